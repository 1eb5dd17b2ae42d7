/*
 * Holds one shared GroupSelector and one SutConnect, both built from the product code and version,
 * and routes the SutBrick logger's Fatal, Error, Warn and Info levels into Global.Log. The static
 * constructor runs before the first use of any member, so the loggers are wired as soon as
 * anything here is touched. RecordProductUsage passes the shared selector and ProfileKey to the
 * shared connection.
 */
using System;

using App.Resources;
using JaldeMex.SoftwareUpdate;
using JaldeMex.SutBrick;
using JaldeMex.SutContracts;

public static class AppServices
{
	private static readonly Guid productCode;
	private static readonly string productVersion;
	public static readonly string ProfileKey;
	private static GroupSelector groupSelector;
	private static SutConnect sutConnection;

	static AppServices()
	{
		productCode = JaldeMex.SesuBrick.Constants.ProductCodeSesu;
		productVersion = Global.GetSesuVersionForProfileUpload();
		ProfileKey = StringDecoder.GetEntry135();
		groupSelector = new GroupSelector(productCode, productVersion, StringDecoder.GetEntry136());
		sutConnection = new SutConnect();
		// Each level forwards to the matching Global.Log method, with the same StringDecoder
		// prefix put in front of the message.
		JaldeMex.SutBrick.Logger.FatalLogger = new JaldeMex.SutBrick.Logger.LogMethod(LogFatal);
		JaldeMex.SutBrick.Logger.ErrorLogger = new JaldeMex.SutBrick.Logger.LogMethod(LogError);
		JaldeMex.SutBrick.Logger.WarnLogger = new JaldeMex.SutBrick.Logger.LogMethod(LogWarning);
		JaldeMex.SutBrick.Logger.InfoLogger = new JaldeMex.SutBrick.Logger.LogMethod(LogInfo);
	}

	public static void RecordProductUsage()
	{
		GetSutConnection().IncreaseProductCounter(GetGroupSelector(), ProfileKey, 0d);
	}

	public static GroupSelector GetGroupSelector()
	{
		return groupSelector;
	}

	public static SutConnect GetSutConnection()
	{
		return sutConnection;
	}

	private static void LogFatal(string message)
	{
		Global.Log.Fatal(StringDecoder.GetEntry137() + message);
	}

	private static void LogError(string message)
	{
		Global.Log.Error(StringDecoder.GetEntry137() + message);
	}

	private static void LogWarning(string message)
	{
		Global.Log.Warn(StringDecoder.GetEntry137() + message);
	}

	private static void LogInfo(string message)
	{
		Global.Log.Info(StringDecoder.GetEntry137() + message);
	}
}
