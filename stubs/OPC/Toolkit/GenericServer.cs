// Stand-in for the DANSrv OPC DA server toolkit's GenericServer: the base class of a plug-in
// (014's AfsClass, ModbusClass, BioFloProAB), with the members the plug-in calls. The plug-in
// adds its items and publishes their values here; the generic server executable (stubs/OPC/Server)
// serves this cache to the clients. Declared in the plug-in's namespace, as the toolkit's
// customization files are.
using System;
using System.Collections.Generic;

namespace QuaveTo
{
    public class GenericServer
    {
        private const int S_OK = 0;
        private const int E_INVALIDARG = unchecked((int)0x80070057);

        /// <summary>Adds an item to the server's cache under the plug-in's handle.</summary>
        public static int AddItem(int AppItemHandle, string ItemId, int AccessRights, object InitValue, short quality, DateTime timestamp, int scanRate)
        {
            lock (DANSrv.ItemCache.Items)
            {
                if (DANSrv.ItemCache.Items.ContainsKey(AppItemHandle)) return E_INVALIDARG;
                DANSrv.ItemCache.Items.Add(AppItemHandle, new DANSrv.CachedItem
                {
                    ItemId = ItemId, AccessRights = AccessRights, Value = InitValue, Quality = quality, TimeStamp = timestamp
                });
            }
            return S_OK;
        }

        /// <summary>Publishes a new value of an item.</summary>
        public static int SetItemValue(int AppItemHandle, object newValue, short quality, DateTime timestamp)
        {
            lock (DANSrv.ItemCache.Items)
            {
                if (!DANSrv.ItemCache.Items.TryGetValue(AppItemHandle, out DANSrv.CachedItem item)) return E_INVALIDARG;
                item.Value = newValue;
                item.Quality = quality;
                item.TimeStamp = timestamp;
            }
            return S_OK;
        }
    }
}

namespace DANSrv
{
    public class CachedItem
    {
        public string ItemId;
        public int AccessRights;
        public object Value;
        public short Quality;
        public DateTime TimeStamp;
    }

    /// <summary>The server's items by the plug-in's handle, in the order they were added. Lock Items to use it.</summary>
    public static class ItemCache
    {
        public static readonly Dictionary<int, CachedItem> Items = new Dictionary<int, CachedItem>();
    }
}
