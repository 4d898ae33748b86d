/*
 * Holds one provider facility's record as a value type: identifiers, status, mailing address,
 * phone, fax, email, contact name, NPI and an integer type. Each property reads and writes one
 * private field with no checks. In a default instance every string is null and Type is 0. Because
 * it is a struct, each assignment or argument copies all fields, so changing a copy leaves the
 * original unchanged.
 */
using System;
using System.Runtime.InteropServices;

namespace BelriBex.Common
{
    //facility information object
    [ComVisible(false)]
    public struct Facility
    {
        /// <summary>
        /// Backs FacilityCode.
        /// </summary>
        private string _provId;
        private string _provName;
        private string _provStatus;
        private string _provA1;//provider's mail address: address 1
        private string _provA2;//provider's mail address: address 2
        private string _provCity;//provider's mail address: city
        private string _provSta;//provider's mail address: state
        private string _provZip;//provider's mail address: zip
        private string _provPhone;//start of provider's optional contact person and phone number...
        private string _provAlt;
        private string _provFax;
        private string _provEmail;
        private string _provDrFirst;
        private string _provDrLast;
        /// <summary>
        /// Backs ContactMiddleInitial.
        /// </summary>
        private string _provDrSt;
        private string _npi;
        //provider's type, for identification of which type of facility the claim should be linked to
        private int _provType;

        /// <summary>
        /// Exposes _provId under a different name.
        /// </summary>
        public string FacilityCode
        {
            get { return _provId; }
            set { _provId = value; }
        }

        public string Name
        {
            get { return _provName; }
            set { _provName = value; }
        }

        public string Status
        {
            get { return _provStatus; }
            set { _provStatus = value; }
        }

        public string Address1
        {
            get { return _provA1; }
            set { _provA1 = value; }
        }

        public string Address2
        {
            get { return _provA2; }
            set { _provA2 = value; }
        }

        public string City
        {
            get { return _provCity; }
            set { _provCity = value; }
        }

        public string State
        {
            get { return _provSta; }
            set { _provSta = value; }
        }

        public string Zip
        {
            get { return _provZip; }
            set { _provZip = value; }
        }

        public string Phone
        {
            get { return _provPhone; }
            set { _provPhone = value; }
        }

        public string AltPhone
        {
            get { return _provAlt; }
            set { _provAlt = value; }
        }

        public string Fax
        {
            get { return _provFax; }
            set { _provFax = value; }
        }

        public string Email
        {
            get { return _provEmail; }
            set { _provEmail = value; }
        }

        public string ContactFirstName
        {
            get { return _provDrFirst; }
            set { _provDrFirst = value; }
        }

        public string ContactLastName
        {
            get { return _provDrLast; }
            set { _provDrLast = value; }
        }

        /// <summary>
        /// Reads and writes _provDrSt.
        /// </summary>
        public string ContactMiddleInitial
        {
            get { return _provDrSt; }
            set { _provDrSt = value; }
        }

        public string NPI
        {
            get { return _npi; }
            set { _npi = value; }
        }

        /// <summary>
        /// Should only be one 1 if PracType is a SchedAnywhere Facility
        /// </summary>
        public int Type
        {
            // Stores any int; nothing here enforces the value described in the summary.
            get { return _provType; }
            set { _provType = value; }
        }
    }
}
