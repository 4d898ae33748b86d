namespace BelriBex.Edi.Edi271.DataTransformation
{
	/// <summary>
	/// A person or organisation named in a 271 (NM1 with its N3, N4 and PER): entity code, name,
	/// address and up to three contact numbers with their qualifiers. Every field starts empty.
	/// </summary>
	public class LocationEntity
	{
		private string _entityIDCode = string.Empty;
		private string _firstName = string.Empty;
		private string _lastName = string.Empty;
		private string _address = string.Empty;
		private string _city = string.Empty;
		private string _state = string.Empty;
		private string _zipCode = string.Empty;
		private string _contactNumberQualifierOne = string.Empty;
		private string _contactNumberOne = string.Empty;
		private string _contactNumberQualifierTwo = string.Empty;
		private string _contactNumberTwo = string.Empty;
		private string _contactNumberQualifierThree = string.Empty;
		private string _contactNumberThree = string.Empty;

		public string EntityIDCode
		{
			get { return _entityIDCode; }
			set { _entityIDCode = value; }
		}

		public string FirstName
		{
			get { return _firstName; }
			set { _firstName = value; }
		}

		public string LastName
		{
			get { return _lastName; }
			set { _lastName = value; }
		}

		public string Address
		{
			get { return _address; }
			set { _address = value; }
		}

		public string City
		{
			get { return _city; }
			set { _city = value; }
		}

		public string State
		{
			get { return _state; }
			set { _state = value; }
		}

		public string ZipCode
		{
			get { return _zipCode; }
			set { _zipCode = value; }
		}

		public string ContactNumberQualifierOne
		{
			get { return _contactNumberQualifierOne; }
			set { _contactNumberQualifierOne = value; }
		}

		public string ContactNumberOne
		{
			get { return _contactNumberOne; }
			set { _contactNumberOne = value; }
		}

		public string ContactNumberQualifierTwo
		{
			get { return _contactNumberQualifierTwo; }
			set { _contactNumberQualifierTwo = value; }
		}

		public string ContactNumberTwo
		{
			get { return _contactNumberTwo; }
			set { _contactNumberTwo = value; }
		}

		public string ContactNumberQualifierThree
		{
			get { return _contactNumberQualifierThree; }
			set { _contactNumberQualifierThree = value; }
		}

		public string ContactNumberThree
		{
			get { return _contactNumberThree; }
			set { _contactNumberThree = value; }
		}
	}
}
