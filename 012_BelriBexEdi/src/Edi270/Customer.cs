/*
 * Holds a customer's identity and demographic fields, with setters that turn null into an empty
 * string or DateTime.MinValue so that no property ever returns null.
 */
using System;

namespace BelriBex.Edi.Edi270
{
    /// <summary>
    /// Represents a Customer
    /// </summary>
    public class Customer
    {
        #region private members

        private System.String _customerID;
        private System.String _firstName;
        private System.String _lastName;
        private System.String _middleInitial;
        private System.DateTime? _dateOfBirth;
        private System.String _employeeID;
        private System.String _taxID;
        private System.String _gender;

        #endregion

        #region constructors

        /// <summary>
        /// Initializes an empty instance of the Customer class
        /// </summary>
        public Customer()
        {
            // These defaults match what the setters store for null, so a fresh instance and one
            // given nulls read the same.
            _customerID = string.Empty;
            _firstName = string.Empty;
            _lastName = string.Empty;
            _middleInitial = string.Empty;
            _dateOfBirth = DateTime.MinValue;
            _employeeID = string.Empty;
            _taxID = string.Empty;
            _gender = string.Empty;
        }

        #endregion

        #region public properties

        /// <summary>CustomerID ID.</summary>
        public string CustomerID
        {
            get { return _customerID; }
            // Null becomes an empty string, so callers can use string members on any of these
            // properties without a null check.
            set { _customerID = (value != null ? value : string.Empty); }
        }

        /// <summary>First Name.</summary>
        public string FirstName
        {
            get { return _firstName; }
            set { _firstName = (value != null ? value : string.Empty); }
        }

        /// <summary>Last Name.</summary>
        public string LastName
        {
            get { return _lastName; }
            set { _lastName = (value != null ? value : string.Empty); }
        }

        /// <summary>Middle Initial.</summary>
        public string MiddleInitial
        {
            get { return _middleInitial; }
            set { _middleInitial = (value != null ? value : string.Empty); }
        }

        /// <summary>
        /// Date Of Birth.
        /// </summary>
        public DateTime? DateOfBirth
        {
            get { return _dateOfBirth; }
            // A null date is stored as DateTime.MinValue, so HasValue is always true and an unset
            // birth date has to be detected by comparing with MinValue.
            set { _dateOfBirth = (value.HasValue ? value : DateTime.MinValue); }
        }

        /// <summary>
        /// Employee ID.
        /// </summary>
        public string EmployeeID
        {
            get { return _employeeID; }
            set { _employeeID = (value != null ? value : string.Empty); }
        }

        /// <summary>TaxID ID.</summary>
        public string TaxID
        {
            get { return _taxID; }
            set { _taxID = (value != null ? value : string.Empty); }
        }

        /// <summary>Gender ID.</summary>
        public string Gender
        {
            get { return _gender; }
            // Stored as given apart from null; no particular gender codes are checked.
            set { _gender = (value != null ? value : string.Empty); }
        }

        #endregion
    }
}
