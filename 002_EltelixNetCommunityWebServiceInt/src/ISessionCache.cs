/*
 * Keyed cache contract: entries go in with an integer priority and either a fixed expiry time or a
 * sliding interval, leave through Remove, and are read by a get-only indexer.
 */
using System;


namespace Eltelix.NetCommunity.WebService.Interfaces
{
    public interface ISessionCache
    {
        void Insert(string key,
            object value,
            System.DateTime absoluteExpiration,
            int priority);

        void Insert(string key,
            object value, 
            System.TimeSpan slidingExpiration,
            int priority);

        object Remove(string key);

        object this[string key] { get; }
    }
}
