/*
 * Sorts devices into a DeviceFamilyType from either a model name or an order code, and reads a
 * cyber security level from an order code. A model name is searched for a family code anywhere in
 * the text. An order code must start with the family code and, for P5, also yields a P5ModelType.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using VelraBex.Common.Extensions;
using VelraBex.Infrastructure.Enums;

namespace VelraBex.Common.Utils
{
    public class DeviceModelHelper
    {
        public static DeviceFamilyType RecognizeDeviceFamilyType(string modelDeviceName)
        {
            DeviceFamilyType deviceFamilyType = DeviceFamilyType.Unknown;
            if (string.IsNullOrEmpty(modelDeviceName))
            {
                return deviceFamilyType;
            }
            // Tests run in the order P1, P3, P5, V, A3 and the first hit wins, so a name
            // containing both "P3" and "P1" counts as P1.
            if (modelDeviceName.IndexOf("P1", StringComparison.Ordinal) != -1)
            {
                deviceFamilyType = DeviceFamilyType.P1;
            }
            else if (modelDeviceName.IndexOf("P3", StringComparison.Ordinal) != -1)
            {
                deviceFamilyType = DeviceFamilyType.P3;
            }
            else if (modelDeviceName.IndexOf("P5", StringComparison.Ordinal) != -1)
            {
                deviceFamilyType = DeviceFamilyType.P5;
            }
            else if (modelDeviceName.IndexOf("V3", StringComparison.Ordinal) != -1 || modelDeviceName.StartsWith(DeviceFamilyType.V.GetDescription(), StringComparison.Ordinal))
            {
                deviceFamilyType = DeviceFamilyType.V;
            }else if (modelDeviceName.IndexOf("A3", StringComparison.Ordinal) != -1)
            {
                deviceFamilyType = DeviceFamilyType.A3;
            }

            return deviceFamilyType;
        }

        public static KeyValuePair<DeviceFamilyType, P5ModelType> RecognizeDevice(string deviceOrderCode)
        {
            DeviceFamilyType deviceFamilyType = DeviceFamilyType.Unknown;
            P5ModelType modelType = P5ModelType.Unknown;
            if (!string.IsNullOrEmpty(deviceOrderCode))
            {
                if (deviceOrderCode.StartsWith("P1"))
                {
                    deviceFamilyType = DeviceFamilyType.P1;
                }
                else if (deviceOrderCode.StartsWith("P3"))
                {
                    deviceFamilyType = DeviceFamilyType.P3;
                }
                else if (deviceOrderCode.StartsWith("P5"))
                {
                    deviceFamilyType = DeviceFamilyType.P5;
                    // The fourth character selects the model: '2' gives P52X and '3' gives P53X,
                    // so a code starting "P5A2" is P52X. Shorter codes or other characters leave
                    // the model Unknown, and families other than P5 always return Unknown as model
                    // type.
                    if (deviceOrderCode.Length >= 4)
                    {
                        if (deviceOrderCode[3] == '2')
                        {
                            modelType = P5ModelType.P52X;
                        }
                        else if (deviceOrderCode[3] == '3')
                        {
                            modelType = P5ModelType.P53X;
                        }
                    }
                }
                else if (deviceOrderCode.StartsWith("V3") || deviceOrderCode.StartsWith(DeviceFamilyType.V.GetDescription(), StringComparison.Ordinal))
                {
                    deviceFamilyType = DeviceFamilyType.V;
                }else if (deviceOrderCode.StartsWith("A3"))
                {
                    deviceFamilyType = DeviceFamilyType.A3;
                }
            }

            return new KeyValuePair<DeviceFamilyType, P5ModelType>(deviceFamilyType, modelType);
        }

        public static DeviceConnectCyberSecurityLevel GetSecurityLevel(string orderCode)
        {
            // The pattern is not anchored, so it can match anywhere in the string. Counting its
            // parts, the captured character is the third one after the third '-' and is followed
            // by exactly one more character, so a code ending "-12A3" captures 'A'.
            Regex re = new Regex("P5..0-....-.....-..(?<securityLevel>.).");
            Match match = re.Match(orderCode);
            if (match.Success)
            {
                // Compared in upper case, so 'a' also selects AllMemory; any other character, or
                // no match at all, gives Cyber.
                if (match.Groups["securityLevel"].Value.ToUpperInvariant() == "A")
                {
                    return DeviceConnectCyberSecurityLevel.AllMemory;
                }
            }
            return DeviceConnectCyberSecurityLevel.Cyber;
        }
    }
}
