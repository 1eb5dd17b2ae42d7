/*
 * Builds an IConnection of the concrete type named by the generic argument and passes the input
 * and output items straight to its constructor. The type is compared exactly against nine known
 * connection classes. A subclass of a listed class, or any other IConnection implementation,
 * reaches the final throw.
 */
using System;
using VelraBex.Infrastructure.Domain.Logic;
using VelraBex.DomainModel.Logic.Connection;

namespace VelraBex.DomainModel.Logic.Factories
{
    internal static class ConnectionFactory
    {
		/// <summary>
		/// The where constraint only guarantees that T is an IConnection; whether T is supported is
		/// decided at run time by the chain below.
		/// </summary>
		public static IConnection CreateConnection<T>(ILogicItem input, ILogicItem output) where T : IConnection
		{
			Type type = typeof(T);
			if (type == typeof(NormalConnection))
			{
                return new NormalConnection(input, output);
            }
            else if (type == typeof(InvertedConnection))
            {
                return new InvertedConnection(input, output);
            }
            else if (type == typeof(AndConnection))
            {
                return new AndConnection(input, output);
            }
            else if (type == typeof(OrConnection))
            {
                return new OrConnection(input, output);
            }
            else if (type == typeof(ResetConnection))
            {
                return new ResetConnection(input, output);
            }
            else if (type == typeof(SetConnection))
            {
                return new SetConnection(input, output);
            }
            else if (type == typeof(DConnection))
            {
                return new DConnection(input, output);
            }
            else if (type == typeof(LoadConnection))
            {
                return new LoadConnection(input, output);
            }
            else if (type == typeof(CountConnection))
            {
                return new CountConnection(input, output);
            }

            // Reached for any T outside the list; the message names the rejected type.
            throw new NotImplementedException($"ConnectionFactory does not support Type: {type}.");
        }
    }
}
