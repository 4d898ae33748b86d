// The licence data of the registration service (assembly RCMLicense), missing from the tree and
// written from its users: 016 License.vb keeps these objects in files with BinaryFormatter and
// sends them to the registration service; 005 VarConnection.vb holds a Connection and a Screen.
// Every type is [Serializable] for that reason. No key, serial or licence is made here.
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;

namespace RCMLicense
{
    /// <summary>The registration of one installation: who holds it, until when, with which add-ons.</summary>
    [Serializable]
    public class Registration
    {
        public bool Active { get; set; }
        public string SerialNumber { get; set; } = "";
        public string Company { get; set; } = "";
        public string ContactFirst { get; set; } = "";
        public string ContactLast { get; set; } = "";
        public string Address { get; set; } = "";
        public string Address2 { get; set; } = "";
        public string City { get; set; } = "";
        public string State { get; set; } = "";
        public string Zip { get; set; } = "";
        public string Phone { get; set; } = "";
        public string Fax { get; set; } = "";
        public string Email { get; set; } = "";
        public string Comment { get; set; } = "";
        public string Response { get; set; } = "";
        public string StatusMessage { get; set; } = "";
        public DateTime Expiration { get; set; }
        public DateTime Registered { get; set; }
        public DateTime LastCheckin { get; set; }
        public bool HasEli { get; set; }
        public DateTime EliExpire { get; set; }
        public DateTime EliBilled { get; set; }
        public bool HasConEd { get; set; }
        public DateTime ConnEdExpire { get; set; }
        public DateTime ConnEdBilled { get; set; }
        public ConnList Connections { get; set; } = new ConnList();
        public ScreenList Screens { get; set; } = new ScreenList();
    }

    /// <summary>The machine a registration was activated on, and the service's answer.</summary>
    [Serializable]
    public class Activation
    {
        public bool Active { get; set; }
        public DateTime Activated { get; set; }
        public string Key { get; set; } = "";
        public string SerialNumber { get; set; } = "";
        public string DataPath { get; set; } = "";
        public string DomainName { get; set; } = "";
        public string IPAddress { get; set; } = "";
        public FingerPrint Print { get; set; } = new FingerPrint();
        public string Response { get; set; } = "";
        public string Comment { get; set; } = "";
    }

    /// <summary>What identifies a machine; two prints match when their texts are equal.</summary>
    [Serializable]
    public class FingerPrint
    {
        public string OSSerial { get; set; } = "";
        public string ProcessorID { get; set; } = "";
        public string Manuf { get; set; } = "";
        public string Model { get; set; } = "";
        public string BoardSerial { get; set; } = "";
        public string BiosSerial { get; set; } = "";

        public override string ToString()
        {
            return string.Join("|", OSSerial, ProcessorID, Manuf, Model, BoardSerial, BiosSerial);
        }
    }

    /// <summary>An add-on connection of a registration.</summary>
    [Serializable]
    public class Connection
    {
        public bool Active { get; set; }
        public string Name { get; set; } = "";
        public string Description { get; set; } = "";
        public DateTime ExpireDate { get; set; }
    }

    [Serializable]
    public class ConnList : List<Connection>
    {
        /// <summary>The connections of the registration saved in the data folder at path (data.sst,
        /// as License.SaveRegistration writes it); an empty list when there is none.</summary>
        public static ConnList FetchAll(string path)
        {
            string file = Path.Combine(path ?? "", "data.sst");
            if (!File.Exists(file))
                return new ConnList();
            using (FileStream fs = File.OpenRead(file))
            {
                Registration reg = new BinaryFormatter().Deserialize(fs) as Registration;
                return reg == null || reg.Connections == null ? new ConnList() : reg.Connections;
            }
        }
    }

    /// <summary>An add-on screen of a registration.</summary>
    [Serializable]
    public class Screen
    {
        public bool Active { get; set; }
        public string Name { get; set; } = "";
        public DateTime ExpireDate { get; set; }
    }

    [Serializable]
    public class ScreenList : List<Screen>
    {
    }

    /// <summary>The subscription of one practice.</summary>
    [Serializable]
    public class SubPractice
    {
        public Guid ID { get; set; }
        public string PMSID { get; set; }
        public bool Active { get; set; }
        public DateTime ExpireDate { get; set; }
        public bool Removed { get; set; }
    }

    /// <summary>The practices of a subscription in the order they were added, found by practice id
    /// (a Guid) or by PMS id (a string).</summary>
    [Serializable]
    public class SubPracticeList
    {
        private readonly List<object> _keys = new List<object>();
        private readonly List<SubPractice> _values = new List<SubPractice>();

        public int Count { get { return _values.Count; } }

        public List<SubPractice> Values { get { return new List<SubPractice>(_values); } }

        internal SubPractice this[int index] { get { return _values[index]; } }

        public void Add(object key, SubPractice practice)
        {
            if (Contains(key))
                throw new ArgumentException("The practice " + key + " is already in the subscription.");
            _keys.Add(key);
            _values.Add(practice);
        }

        public bool Contains(object key)
        {
            return IndexOf(key) >= 0;
        }

        public void RemoveAt(int index)
        {
            _keys.RemoveAt(index);
            _values.RemoveAt(index);
        }

        /// <summary>The practice added under this key; a string key also finds a practice by its
        /// PMS id. Nothing when there is none.</summary>
        public SubPractice Practice(object key)
        {
            int i = IndexOf(key);
            return i < 0 ? null : _values[i];
        }

        private int IndexOf(object key)
        {
            if (key == null)
                return -1;
            for (int i = 0; i < _keys.Count; i++)
            {
                if (Equals(_keys[i], key))
                    return i;
                string text = key as string;
                if (text != null && string.Equals(_values[i].PMSID, text, StringComparison.OrdinalIgnoreCase))
                    return i;
            }
            return -1;
        }
    }

    /// <summary>The per-practice subscriptions of a registration.</summary>
    [Serializable]
    public class Subscription
    {
        public string SerialNumber { get; set; } = "";
        public DateTime LastCheckIn { get; set; }
        public DateTime LastWarn { get; set; }
        public int NumberOfAMAEdits { get; set; }
        public string StatusMessage { get; set; } = "";
        public SubPracticeList Practices { get; set; } = new SubPracticeList();

        public SubPractice PracticeList(int index)
        {
            return Practices[index];
        }
    }

    /// <summary>A product a serial number can be sold as.</summary>
    [Serializable]
    public class Product
    {
        public string SerialPrefix { get; set; } = "";
        public bool IsPaymaster { get; set; }
    }

    /// <summary>The products this assembly knows; it is given none, so every serial is an
    /// ordinary product.</summary>
    [Serializable]
    public class Products : List<Product>
    {
        public static Products FetchAll()
        {
            return new Products();
        }

        public Product ProductForSerial(string serial)
        {
            foreach (Product p in this)
                if (!string.IsNullOrEmpty(p.SerialPrefix) && serial != null && serial.StartsWith(p.SerialPrefix, StringComparison.OrdinalIgnoreCase))
                    return p;
            return new Product { SerialPrefix = serial ?? "" };
        }
    }
}
