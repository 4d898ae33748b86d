using System.Collections.Generic;

namespace BelriBex.Edi.Edi271.DataTransformation
{
	/// <summary>
	/// One EB segment of a 271 (information code, coverage level, service type, insurance type,
	/// plan description, time period, amount, percent, quantity and its qualifier, in-network
	/// indicator) with the DTP, MSG and AAA that follow it and the entities of its LS/LE group.
	/// Every text starts empty.
	/// </summary>
	public class EligibilityBenefit
	{
		private string _informationCode = string.Empty;
		private string _coverageLevel = string.Empty;
		private string _serviceType = string.Empty;
		private string _insuranceType = string.Empty;
		private string _coverageDescription = string.Empty;
		private string _timePeriodQualifier = string.Empty;
		private string _monetaryAmount = string.Empty;
		private string _percent = string.Empty;
		private string _quantityQualifier = string.Empty;
		private string _quantity = string.Empty;
		private string _inNetwork = string.Empty;
		private string _dateQualifier = string.Empty;
		private string _dateTimeFormatQualifier = string.Empty;
		private string _datePeriod = string.Empty;
		private string _message = string.Empty;
		private RequestValidation _requestValidation = new RequestValidation();
		private List<LocationEntity> _entities = new List<LocationEntity>();

		public EligibilityBenefit()
		{
		}

		/// <summary>
		/// A copy of another benefit: its own texts, the same validation and entities.
		/// </summary>
		protected EligibilityBenefit(EligibilityBenefit source)
		{
			_informationCode = source._informationCode;
			_coverageLevel = source._coverageLevel;
			_serviceType = source._serviceType;
			_insuranceType = source._insuranceType;
			_coverageDescription = source._coverageDescription;
			_timePeriodQualifier = source._timePeriodQualifier;
			_monetaryAmount = source._monetaryAmount;
			_percent = source._percent;
			_quantityQualifier = source._quantityQualifier;
			_quantity = source._quantity;
			_inNetwork = source._inNetwork;
			_dateQualifier = source._dateQualifier;
			_dateTimeFormatQualifier = source._dateTimeFormatQualifier;
			_datePeriod = source._datePeriod;
			_message = source._message;
			_requestValidation = source._requestValidation;
			_entities = new List<LocationEntity>(source._entities);
		}

		public string InformationCode
		{
			get { return _informationCode; }
			set { _informationCode = value; }
		}

		public string CoverageLevel
		{
			get { return _coverageLevel; }
			set { _coverageLevel = value; }
		}

		public string ServiceType
		{
			get { return _serviceType; }
			set { _serviceType = value; }
		}

		public string InsuranceType
		{
			get { return _insuranceType; }
			set { _insuranceType = value; }
		}

		public string CoverageDescription
		{
			get { return _coverageDescription; }
			set { _coverageDescription = value; }
		}

		public string TimePeriodQualifier
		{
			get { return _timePeriodQualifier; }
			set { _timePeriodQualifier = value; }
		}

		public string MonetaryAmount
		{
			get { return _monetaryAmount; }
			set { _monetaryAmount = value; }
		}

		public string Percent
		{
			get { return _percent; }
			set { _percent = value; }
		}

		public string QuantityQualifier
		{
			get { return _quantityQualifier; }
			set { _quantityQualifier = value; }
		}

		public string Quantity
		{
			get { return _quantity; }
			set { _quantity = value; }
		}

		public string InNetwork
		{
			get { return _inNetwork; }
			set { _inNetwork = value; }
		}

		public string DateQualifier
		{
			get { return _dateQualifier; }
			set { _dateQualifier = value; }
		}

		public string DateTimeFormatQualifier
		{
			get { return _dateTimeFormatQualifier; }
			set { _dateTimeFormatQualifier = value; }
		}

		public string DatePeriod
		{
			get { return _datePeriod; }
			set { _datePeriod = value; }
		}

		public string Message
		{
			get { return _message; }
			set { _message = value; }
		}

		public RequestValidation RequestValidation
		{
			get { return _requestValidation; }
			set { _requestValidation = value; }
		}

		/// <summary>
		/// The entity at that place in the benefit's LS/LE group, or null when there is none.
		/// </summary>
		public LocationEntity this[int index]
		{
			get { return index >= 0 && index < _entities.Count ? _entities[index] : null; }
		}

		public void AddEligibilityBenefitEntity(LocationEntity entity)
		{
			_entities.Add(entity);
		}
	}
}
