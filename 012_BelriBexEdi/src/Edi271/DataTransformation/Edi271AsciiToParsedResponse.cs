/*
 * Turns a raw ANSI ASCII X12 eligibility response into an object model of the information source,
 * information receiver, subscriber and dependent, their eligibility benefits, an overall
 * eligibility status, and the interchange and functional acknowledgements. The constructor or the
 * AsciiMessage setter hands the text to three X12 parser objects through their Content property,
 * and ParseMessage then walks the segments those parsers expose and fills the private fields
 * behind the read-only properties. The segment walkers are small state machines: flags and
 * "current" objects carry context from one segment to the next, so segment order decides where
 * each value lands. ParseMessage must run after the message is set, and it computes the status
 * only after the subscriber and dependent are filled, because the status reads them.
 */
using System;
using System.Collections.Generic;
using BelriBex.Common;
using BelriBex.Edi.AnsiAsciiX12;

namespace BelriBex.Edi.Edi271.DataTransformation
{
	/// <summary>
	/// Build with a message (or set AsciiMessage), call ParseMessage, then read the properties;
	/// until ParseMessage runs, every parsed property holds its initial value (null, -1 or empty).
	/// </summary>
	public class Edi271AsciiToParsedResponse
	{
		#region Class Members

		/// <summary>
		/// Set only when the eligibility status calculation throws; the other parse steps do not
		/// touch it.
		/// </summary>
		private bool _errorParsingResponse;
		/// <summary>
		/// Benefit information codes that count toward an active status (1); the inactive list
		/// counts toward 0. A code found in neither list leaves the status unchanged.
		/// </summary>
		private List<string> _activeEligibilityStatusCodes;
		private List<string> _inactiveEligibilityStatusCodes;
		private string _asciiMessage;
		/// <summary>
		/// -1 until a status is computed; GetEligiblityStatus yields 1, 0 or -1.
		/// </summary>
		private int  _eligibilityStatus;
		private string _eligibilityDetails;
		private InformationSource _informationSource;
		private InformationReceiver _informationReceiver;
		private Dependent _dependent;
		private Subscriber _subscriber;
		private InterchangeAcknowledgement _interchangeAcknowledgement;
		private FunctionalAcknowledgement _functionalAcknowledgement;
		

		// ANSI/ASCII x12
		private EdiHierarchyLevelCollection _hierarchyLevels;
		/// <summary>
		/// Parser for the AK1 to AK9 segments read by GetFunctionalAcknowledgement; its Content is
		/// assigned only for a non-empty message.
		/// </summary>
		private EdiFunctionalAcknowledgement _ediFunctionalAcknowledgement;
		/// <summary>
		/// Parser whose Elements feed GetInterchangeAcknowledgement; an empty element list makes
		/// that property null.
		/// </summary>
		private EdiInterchangeAcknowledgement _ediInterchangeAcknowledgement;

		#endregion

		#region Constructors /Destructors

		/// <summary>
		/// Starts with an empty message, so the parsers are created without Content and
		/// ParseMessage yields null parts and status -1 until AsciiMessage is set.
		/// </summary>
		public Edi271AsciiToParsedResponse() : this(string.Empty)
		{
		}

		/// <summary>
		/// The message must not be null, because each Initialize method calls Equals on it.
		/// </summary>
		public Edi271AsciiToParsedResponse(string message)
		{
			_errorParsingResponse = false;
			_asciiMessage = message;
			_eligibilityStatus = -1;
			_eligibilityDetails = string.Empty;
			// Must precede parsing because GetEligiblityStatus looks codes up in these lists; the
			// X12 parsers are then built from the message.
			InitializeStatusCodeLists();
			// ANSI/ASCII x12 initialization
			InitializeAnsiAsciiX12();
		}

		#endregion


		#region Class Properties


		public FunctionalAcknowledgement FunctionalAcknowledgement
		{
			get{ return _functionalAcknowledgement;}
		}

		public InterchangeAcknowledgement InterchangeAcknowledgement
		{
			get{ return _interchangeAcknowledgement;}
		}

		public string AsciiMessage
		{
			get{ return _asciiMessage; }
			// Rebuilds the three parsers from the new text but leaves earlier parsed results in
			// place; call ParseMessage again to refresh the properties.
			set
			{
				_asciiMessage = value;
				InitializeAnsiAsciiX12();
			}
		}

		public int EligibilityStatus
		{
			get{ return _eligibilityStatus;}
		}

		public string EligibilityDetails
		{
			get{ return _eligibilityDetails; }
		}

		public InformationSource InformationSource
		{
			get{ return _informationSource; }
		}

		public InformationReceiver InformationReceiver
		{
			get{ return _informationReceiver; }
		}

		public Subscriber Subscriber
		{
			get{ return _subscriber; }
		}

		public Dependent Dependent
		{
			get{ return _dependent; }
		}

		/// <summary>
		/// True only when computing the eligibility status threw; exceptions in the other parse
		/// steps are not caught here and reach the caller of ParseMessage.
		/// </summary>
		public bool ErrorParsingResponse
		{
			get{ return _errorParsingResponse; }
		}
		
		
		#endregion

		#region Class Methods

		/// <summary>
		/// Each Get method reads the parsers built from the current message, and calling it again
		/// overwrites every result. The status line must stay after GetDependent and GetSubscriber,
		/// because it reads _dependent and _subscriber; moved earlier it would see null or stale
		/// values.
		/// </summary>
		public void ParseMessage()
		{
			 _informationSource = this.GetInformationSource();
			_informationReceiver = this.GetInformationReceiver();
			_dependent = this.GetDependent();
			_subscriber = this.GetSubscriber();
			_eligibilityStatus = this.GetEligiblityStatus();
			_interchangeAcknowledgement = this.GetInterchangeAcknowledgement();
			_functionalAcknowledgement = this.GetFunctionalAcknowledgement();
		}

		/// <summary>
		/// Codes "1" to "5" make a benefit count as active and "6" to "8" as inactive when
		/// GetEligiblityStatus compares them with each benefit's InformationCode.
		/// </summary>
		private void InitializeStatusCodeLists()
		{
			_activeEligibilityStatusCodes = new List<string>();
			_activeEligibilityStatusCodes.Add("1");
			_activeEligibilityStatusCodes.Add("2");
			_activeEligibilityStatusCodes.Add("3");
			_activeEligibilityStatusCodes.Add("4");
			_activeEligibilityStatusCodes.Add("5");

			_inactiveEligibilityStatusCodes = new List<string>();
			_inactiveEligibilityStatusCodes.Add("6");
			_inactiveEligibilityStatusCodes.Add("7");
			_inactiveEligibilityStatusCodes.Add("8");
		}

		/// <summary>
		/// Returns null when the message has no information source level. An AAA segment before any
		/// NM1 is stored as SourceLevelValidation and one after an NM1 as SourceNameValidation; a
		/// later AAA in the same position replaces the earlier one.
		/// </summary>
		private InformationSource GetInformationSource()
		{
			InformationSource source = null;
			EdiHierarchyLevel hierarchyLevel = this.GetHierarchyLevel(Edi271HierarchyLevels.InformationSourceLoop);
			
			if(hierarchyLevel != null)
			{
				source = new InformationSource();
				bool nameEleValidation = false;
				RequestValidation informationSourceValidation;
				// Only NM1 and AAA headers matter here; any other segment in the level is skipped.
				foreach(EdiSegment segment in hierarchyLevel.Segments)
				{
					switch(segment.Header)
					{
						case "NM1":
							nameEleValidation = true;
							break;
						case "AAA":
							// AAA elements 1, 3 and 4 are kept; element 2 is not read.
							informationSourceValidation = new RequestValidation();
							foreach(EdiElement element in segment.Elements)
							{
								switch(element.SegmentElementID)
								{
									case 1:
										informationSourceValidation.ValidRequest = element.Content;
										break;
									case 3:
										informationSourceValidation.RejectionCode = element.Content;
										break;
									case 4:
										informationSourceValidation.FollowUpCode = element.Content;
										break;
								}
							}
							if(!nameEleValidation)
								source.SourceLevelValidation = informationSourceValidation;
							else
								source.SourceNameValidation = informationSourceValidation;
							break;
					}
				}
			}
			
			return source;
		}

		/// <summary>
		/// Same walk as GetInformationSource, except that only an AAA following an NM1 is kept, as
		/// ReceiverNameValidation; an AAA met before any NM1 is parsed and then dropped. Returns
		/// null when the level is absent.
		/// </summary>
		private InformationReceiver GetInformationReceiver()
		{
			InformationReceiver receiver = null;
			EdiHierarchyLevel hierarchyLevel = this.GetHierarchyLevel(Edi271HierarchyLevels.InformationReceiverLoop);
			
			if(hierarchyLevel != null)
			{
				receiver = new InformationReceiver();
				bool nameEleValidation = false;
				RequestValidation informationReceiverValidation;
				foreach(EdiSegment segment in hierarchyLevel.Segments)
				{
					switch(segment.Header)
					{
						case "NM1":
							nameEleValidation = true;
							break;
						case "AAA":
							informationReceiverValidation = new RequestValidation();
							foreach(EdiElement element in segment.Elements)
							{
								switch(element.SegmentElementID)
								{
									case 1:
										informationReceiverValidation.ValidRequest = element.Content;
										break;
									case 3:
										informationReceiverValidation.RejectionCode = element.Content;
										break;
									case 4:
										informationReceiverValidation.FollowUpCode = element.Content;
										break;
								}
							}
							
							if(nameEleValidation)
								receiver.ReceiverNameValidation = informationReceiverValidation;
							break;
					}
				}
			}
			
			return receiver;
		}

		/// <summary>
		/// Reads the dependent level in order. NM1, N3, N4 and PER fill a current entity, and the
		/// first EB copies that entity onto the dependent. Every later EB opens a new benefit and
		/// files the previous one. Entities between LS and LE are attached to the open benefit.
		/// Example: NM1, N3, EB(a), DTP, LS, NM1(p), LE, EB(b), MSG gives the name and address from
		/// the first NM1 and N3, then benefits [a holding entity p and the dates, b holding the
		/// message].
		/// </summary>
		private Dependent GetDependent()
		{
			Dependent dependent = null;
			EligibilityBenefit benefit = null;
			LocationEntity entity = null;
			EdiHierarchyLevel hierarchyLevel = this.GetHierarchyLevel(Edi271HierarchyLevels.DependentLoop);

			if(hierarchyLevel != null)
			{
				dependent = new Dependent();
				// True between an LS and the next LE; entities met there belong to the open
				// benefit, not to the dependent.
				bool nameEleValidation = false;
				// Despite its name, this flag means an EB has opened a benefit; it switches AAA,
				// DTP and MSG from the dependent to that benefit.
				bool subscriber = false;
				foreach(EdiSegment segment in hierarchyLevel.Segments)
				{
					switch(segment.Header)
					{
						case "NM1":
							
							// Inside an LS loop, a new NM1 first hands the previous loop entity to
							// the open benefit, so consecutive names in one loop each become their
							// own entity.
							if(entity != null)
							{
								if(nameEleValidation)
								{
									benefit.AddEligibilityBenefitEntity(entity);
									entity = null;
								}
							}
							
							// N3, N4 and PER write to this entity, so each of them expects an NM1
							// earlier in the level or after the last EB.
							entity = new LocationEntity();
							foreach(EdiElement element in segment.Elements)
							{
								switch(element.SegmentElementID)
								{
									case 3:
										entity.LastName = element.Content;
										break;
									case 4:
										entity.FirstName = element.Content;
										break;
								}
							}
							
							break;
						case "N3":
							foreach(EdiElement element in segment.Elements)
							{
								switch(element.SegmentElementID)
								{
									case 1:
										entity.Address = element.Content;
										break;
								}
							}
							break;
						case "N4":
							foreach(EdiElement element in segment.Elements)
							{
								switch(element.SegmentElementID)
								{
									case 1:
										entity.City = element.Content;
										break;
									case 2:
										entity.State = element.Content;
										break;
									case 3:
										entity.ZipCode = element.Content;
										break;
								}
							}
							break;
						case "PER":
							foreach(EdiElement element in segment.Elements)
							{
								switch(element.SegmentElementID)
								{
									case 3:
										entity.ContactNumberQualifierOne = element.Content;
										break;
									case 4:
										entity.ContactNumberOne = element.Content;
										break;
									case 5:
										entity.ContactNumberQualifierTwo = element.Content;
										break;
									case 6:
										entity.ContactNumberTwo = element.Content;
										break;
									case 7:
										entity.ContactNumberQualifierThree = element.Content;
										break;
									case 8:
										entity.ContactNumberThree = element.Content;
										break;
								}
							}
							break;
						case "AAA":
							RequestValidation dependentValidation = new RequestValidation();
							foreach(EdiElement element in segment.Elements)
							{
								switch(element.SegmentElementID)
								{
									case 1:
										dependentValidation.ValidRequest = element.Content;
										break;
									case 3:
										dependentValidation.RejectionCode = element.Content;
										break;
									case 4:
										dependentValidation.FollowUpCode = element.Content;
										break;
								}
							}
							
							// Before the first EB the AAA describes the dependent itself; after
							// it, the AAA goes to the benefit currently open.
							if(!subscriber)
								dependent.RequestValidation = dependentValidation;
							else
								benefit.RequestValidation = dependentValidation;
							break;
						case "EB":
							
							// The first EB closes the name section: the entity is copied field by
							// field onto the dependent and cleared, so an NM1 after an EB starts a
							// fresh entity. This branch expects an NM1 before the first EB.
							if(subscriber == false)
							{
								dependent.Address = entity.Address;
								dependent.City = entity.City;
								dependent.ContactNumberOne = entity.ContactNumberOne;
								dependent.ContactNumberQualifierOne = entity.ContactNumberQualifierOne;
								dependent.ContactNumberTwo = entity.ContactNumberTwo;
								dependent.ContactNumberQualifierTwo = entity.ContactNumberQualifierTwo;
								dependent.ContactNumberThree = entity.ContactNumberThree;
								dependent.ContactNumberQualifierThree = entity.ContactNumberQualifierThree;
								dependent.FirstName = entity.FirstName;
								dependent.LastName = entity.LastName;
								dependent.State = entity.State;
								dependent.ZipCode = entity.ZipCode;
								entity = null;
							}
							else
							{
								// On a later EB the benefit opened by the previous EB is complete
								// and is added to the dependent before a new one replaces it.
								subscriber = false;
								dependent.AddEligibilityBenefit(benefit);
							}
							
							subscriber = true;
							benefit = new EligibilityBenefit();
							
							// EB elements 1 to 10 and 12 are mapped; element 11 is not read.
							foreach(EdiElement element in segment.Elements)
							{
								switch(element.SegmentElementID)
								{
									case 1:
										benefit.InformationCode = element.Content;
										break;
									case 2:
										benefit.CoverageLevel = element.Content;
										break;
									case 3:
										benefit.ServiceType = element.Content;
										break;
									case 4:
										benefit.InsuranceType = element.Content;
										break;
									case 5:
										benefit.CoverageDescription = element.Content;
										break;
									case 6:
										benefit.TimePeriodQualifier = element.Content;
										break;
									case 7:
										benefit.MonetaryAmount = element.Content;
										break;
									case 8:
										benefit.Percent = element.Content;
										break;
									case 9:
										benefit.QuantityQualifier = element.Content;
										break;
									case 10:
										benefit.Quantity = element.Content;
										break;
									case 12:
										benefit.InNetwork = element.Content;
										break;
								}
							}
							
							break;
						case "DTP":
							// DTP and MSG before any EB are ignored; after it they describe the
							// benefit currently open.
							if(subscriber)
							{
								foreach(EdiElement element in segment.Elements)
								{
									switch(element.SegmentElementID)
									{
										case 1:
											benefit.DateQualifier = element.Content;
											break;
										case 2:
											benefit.DateTimeFormatQualifier = element.Content;
											break;
										case 3:
											benefit.DatePeriod = element.Content;
											break;
									}
								}
							}
							break;
						case "MSG":
							if(subscriber)
							{
								foreach(EdiElement element in segment.Elements)
								{
									switch(element.SegmentElementID)
									{
										case 1:
											benefit.Message = element.Content;
											break;
									}
								}
							}
							break;
						case "LS":
							nameEleValidation = true;
							break;
						// LE attaches the last loop entity to the open benefit and ends the loop,
						// so later NM1 segments no longer attach to it.
						case "LE":
							if(entity != null)
							{
								if(nameEleValidation)
								{
									benefit.AddEligibilityBenefitEntity(entity);
									entity = null;
								}
							}
							nameEleValidation = false;
							break;
					}
				}

				// With no EB in the level the last entity becomes the dependent's name and
				// address; otherwise the last open benefit, which no later EB has filed, is added
				// here.
				if(subscriber == false)
				{
					if(entity != null)
					{
						dependent.Address = entity.Address;
						dependent.City = entity.City;
						dependent.ContactNumberOne = entity.ContactNumberOne;
						dependent.ContactNumberQualifierOne = entity.ContactNumberQualifierOne;
						dependent.ContactNumberTwo = entity.ContactNumberTwo;
						dependent.ContactNumberQualifierTwo = entity.ContactNumberQualifierTwo;
						dependent.ContactNumberThree = entity.ContactNumberThree;
						dependent.ContactNumberQualifierThree = entity.ContactNumberQualifierThree;
						dependent.FirstName = entity.FirstName;
						dependent.LastName = entity.LastName;
						dependent.State = entity.State;
						dependent.ZipCode = entity.ZipCode;
						entity = null;
					}
				}
				else
				{
					if(benefit != null)
					{
						subscriber = false;
						dependent.AddEligibilityBenefit(benefit);
					}
				}
			}

			return dependent;
		}

		/// <summary>
		/// Mirrors GetDependent for the subscriber level, with the same segment rules and the same
		/// LS/LE handling. In addition, the NM1 element 1 is captured as EntityIDCode. Returns null
		/// when the level is absent.
		/// </summary>
		private Subscriber GetSubscriber()
		{
			Subscriber subscriber = null;
			EligibilityBenefit benefit = null;
			LocationEntity entity = null;
			EdiHierarchyLevel hierarchyLevel = this.GetHierarchyLevel(Edi271HierarchyLevels.SubscriberLoop);

			if(hierarchyLevel != null)
			{
				subscriber = new Subscriber();
				bool nameEleValidation = false;
				// Set by the first EB; after that, AAA, DTP and MSG apply to the open benefit
				// instead of the subscriber.
				bool subscriberFound = false;
				foreach(EdiSegment segment in hierarchyLevel.Segments)
				{
					switch(segment.Header)
					{
						case "NM1":
							if(entity != null)
							{
								if(nameEleValidation)
								{
									benefit.AddEligibilityBenefitEntity(entity);
									entity = null;
								}
							}
							
							entity = new LocationEntity();
							foreach(EdiElement element in segment.Elements)
							{
								switch(element.SegmentElementID)
								{
									case 1:
										entity.EntityIDCode = element.Content;
										break;
									case 3:
										entity.LastName = element.Content;
										break;
									case 4:
										entity.FirstName = element.Content;
										break;
								}
							}
							break;
						case "N3":
							foreach(EdiElement element in segment.Elements)
							{
								switch(element.SegmentElementID)
								{
									case 1:
										entity.Address = element.Content;
										break;
								}
							}
							break;
						case "N4":
							foreach(EdiElement element in segment.Elements)
							{
								switch(element.SegmentElementID)
								{
									case 1:
										entity.City = element.Content;
										break;
									case 2:
										entity.State = element.Content;
										break;
									case 3:
										entity.ZipCode = element.Content;
										break;
								}
							}
							break;
						case "PER":
							foreach(EdiElement element in segment.Elements)
							{
								switch(element.SegmentElementID)
								{
									case 3:
										entity.ContactNumberQualifierOne = element.Content;
										break;
									case 4:
										entity.ContactNumberOne = element.Content;
										break;
									case 5:
										entity.ContactNumberQualifierTwo = element.Content;
										break;
									case 6:
										entity.ContactNumberTwo = element.Content;
										break;
									case 7:
										entity.ContactNumberQualifierThree = element.Content;
										break;
									case 8:
										entity.ContactNumberThree = element.Content;
										break;
								}
							}
							break;
						case "AAA":
							RequestValidation subscriberValidation = new RequestValidation();
							foreach(EdiElement element in segment.Elements)
							{
								switch(element.SegmentElementID)
								{
									case 1:
										subscriberValidation.ValidRequest = element.Content;
										break;
									case 3:
										subscriberValidation.RejectionCode = element.Content;
										break;
									case 4:
										subscriberValidation.FollowUpCode = element.Content;
										break;
								}
							}
							
							if(!subscriberFound)
								subscriber.RequestValidation = subscriberValidation;
							else
								benefit.RequestValidation = subscriberValidation;
							break;
						case "EB":
							
							// The first EB copies the current entity onto the subscriber and
							// clears it; this copy does not include EntityIDCode.
							if(subscriberFound == false)
							{
								subscriber.Address = entity.Address;
								subscriber.City = entity.City;
								subscriber.ContactNumberOne = entity.ContactNumberOne;
								subscriber.ContactNumberQualifierOne = entity.ContactNumberQualifierOne;
								subscriber.ContactNumberTwo = entity.ContactNumberTwo;
								subscriber.ContactNumberQualifierTwo = entity.ContactNumberQualifierTwo;
								subscriber.ContactNumberThree = entity.ContactNumberThree;
								subscriber.ContactNumberQualifierThree = entity.ContactNumberQualifierThree;
								subscriber.FirstName = entity.FirstName;
								subscriber.LastName = entity.LastName;
								subscriber.State = entity.State;
								subscriber.ZipCode = entity.ZipCode;
								entity = null;
							}
							else
							{
								// Later EB segments first file the benefit opened by the previous
								// EB on the subscriber.
								subscriberFound = false;
								subscriber.AddEligibilityBenefit(benefit);
							}
							
							subscriberFound = true;
							benefit = new EligibilityBenefit();
							
							foreach(EdiElement element in segment.Elements)
							{
								switch(element.SegmentElementID)
								{
									case 1:
										benefit.InformationCode = element.Content;
										break;
									case 2:
										benefit.CoverageLevel = element.Content;
										break;
									case 3:
										benefit.ServiceType = element.Content;
										break;
									case 4:
										benefit.InsuranceType = element.Content;
										break;
									case 5:
										benefit.CoverageDescription = element.Content;
										break;
									case 6:
										benefit.TimePeriodQualifier = element.Content;
										break;
									case 7:
										benefit.MonetaryAmount = element.Content;
										break;
									case 8:
										benefit.Percent = element.Content;
										break;
									case 9:
										benefit.QuantityQualifier = element.Content;
										break;
									case 10:
										benefit.Quantity = element.Content;
										break;
									case 12:
										benefit.InNetwork = element.Content;
										break;
								}
							}
							break;
						case "DTP":
							if(subscriberFound)
							{
								foreach(EdiElement element in segment.Elements)
								{
									switch(element.SegmentElementID)
									{
										case 1:
											benefit.DateQualifier = element.Content;
											break;
										case 2:
											benefit.DateTimeFormatQualifier = element.Content;
											break;
										case 3:
											benefit.DatePeriod = element.Content;
											break;
									}
								}
							}
							break;
						case "MSG":
							if(subscriberFound)
							{
								foreach(EdiElement element in segment.Elements)
								{
									switch(element.SegmentElementID)
									{
										case 1:
											benefit.Message = element.Content;
											break;
									}
								}
							}
							break;
						case "LS":
							nameEleValidation = true;
							break;
						case "LE":
							if(entity != null)
							{
								if(nameEleValidation)
								{
									benefit.AddEligibilityBenefitEntity(entity);
									entity = null;
								}
							}
							nameEleValidation = false;
							break;
					}
				}
				
				// With no EB the entity is copied, this time including EntityIDCode; otherwise the
				// final open benefit is filed.
				if(subscriberFound == false)
				{
					if(entity != null)
					{
						subscriber.Address = entity.Address;
						subscriber.City = entity.City;
						subscriber.ContactNumberOne = entity.ContactNumberOne;
						subscriber.ContactNumberQualifierOne = entity.ContactNumberQualifierOne;
						subscriber.ContactNumberTwo = entity.ContactNumberTwo;
						subscriber.ContactNumberQualifierTwo = entity.ContactNumberQualifierTwo;
						subscriber.ContactNumberThree = entity.ContactNumberThree;
						subscriber.ContactNumberQualifierThree = entity.ContactNumberQualifierThree;
						subscriber.FirstName = entity.FirstName;
						subscriber.LastName = entity.LastName;
						subscriber.State = entity.State;
						subscriber.ZipCode = entity.ZipCode;
						subscriber.EntityIDCode = entity.EntityIDCode;
						entity = null;
					}
				}
				else
				{
					if(benefit != null)
					{
						subscriberFound = false;
						subscriber.AddEligibilityBenefit(benefit);
					}
				}
			}

			return subscriber;
		}

		/// <summary>
		/// The dependent's benefits take priority, and the subscriber's are used only when the
		/// dependent has none. Agreeing codes give 1 for active or 0 for inactive. A mix, no
		/// matching code or no benefits gives -1. Example: codes "1","6" set the status to 1 and
		/// then, on "6", to -1 and stop; codes "6","7" give 0.
		/// </summary>
		private int GetEligiblityStatus()
		{
			int status = -1;

			try
			{
				List<EligibilityBenefit> benefits = null;
				
				if(_dependent != null && _dependent.EligibilityBenefitCount > 0)
					benefits = _dependent.EligibilityBenefits;
				else if(_subscriber != null && _subscriber.EligibilityBenefitCount > 0)
					benefits = _subscriber.EligibilityBenefits;
					
				if(benefits != null)
				{
					// Assigned just before each use, so its starting value never reaches the
					// result.
					int newEligibilityStatus = -3;
					string informationCode;
					foreach(EligibilityBenefit benefitEntity in benefits)
					{
						informationCode = benefitEntity.InformationCode;
						if(_activeEligibilityStatusCodes.Contains(informationCode))
						{
							newEligibilityStatus = 1;
							// A conflict with an earlier inactive code ends the scan at -1, so
							// later codes cannot change it.
							if(status == 0)
							{
								status = -1;
								break;
							}
							else
							{
								status = newEligibilityStatus;
							}
						}
						else if(this._inactiveEligibilityStatusCodes.Contains(informationCode))
						{
							newEligibilityStatus = 0;
							// A conflict with an earlier active code likewise ends the scan at -1.
							if(status == 1)
							{
								status = -1;
								break;
							}
							else
							{
								status = newEligibilityStatus;
							}
						}
					}
				}
			}
			catch(Exception) 
			{
				// The status already reached when the exception occurred is returned.
				_errorParsingResponse = true;
			}

			return status;
		}

		/// <summary>
		/// Returns null when the interchange acknowledgement parser found no elements; otherwise
		/// elements 1 to 5 are copied by position.
		/// </summary>
		private InterchangeAcknowledgement GetInterchangeAcknowledgement()
		{
			InterchangeAcknowledgement acknowledgement = null;

			if(_ediInterchangeAcknowledgement.Elements.Count > 0)
			{
				acknowledgement = new InterchangeAcknowledgement();

				foreach(EdiElement element in _ediInterchangeAcknowledgement.Elements)
				{
					switch(element.SegmentElementID)
					{
						case 1:
							acknowledgement.ControlNumber = element.Content;
							break;
						case 2:
							acknowledgement.Date = element.Content;
							break;
						case 3:
							acknowledgement.Time = element.Content;
							break;
						case 4:
							acknowledgement.Code = element.Content;
							break;
						case 5:
							acknowledgement.NoteCode = element.Content;
							break;
					}
				}
			}

			return acknowledgement;
		}

		/// <summary>
		/// Returns null when no acknowledgement segments were parsed. AK1 and AK9 set the group
		/// header and trailer, and AK2 opens a transaction. AK3 and AK4 build its note groups, and
		/// AK5 closes it and adds it to Transactions. A transaction with no AK5 is never added.
		/// </summary>
		private FunctionalAcknowledgement GetFunctionalAcknowledgement()
		{
			FunctionalAcknowledgement acknowledgement = null;
            
			if( _ediFunctionalAcknowledgement.Segments.Count > 0 )
			{
				acknowledgement = new FunctionalAcknowledgement();

				// Created ahead of the loop so that segments arriving before their usual opener,
				// such as an AK4 before any AK3, still have an object to write to.
				FunctionalAcknowledgementTransaction transaction			   = new FunctionalAcknowledgementTransaction();
				FunctionalAcknowledgementTransactionNotes transactionNotes	   = new FunctionalAcknowledgementTransactionNotes();
				// True while an AK3 group has not yet been attached; it keeps AK5 and the next AK3
				// from attaching the same group twice.
				bool notesPending = false;
					
				FunctionalAcknowledgementGroupHeader groupHeader			   = new FunctionalAcknowledgementGroupHeader();
				FunctionalAcknowledgementTransactionHeader transactionHeader   = new FunctionalAcknowledgementTransactionHeader();
				FunctionalAcknowledgementSegmentNote segmentNote			   = new FunctionalAcknowledgementSegmentNote();
				FunctionalAcknowledgementElementNote elementNote			   = new FunctionalAcknowledgementElementNote();
				FunctionalAcknowledgementTransactionTrailer transactionTrailer = new FunctionalAcknowledgementTransactionTrailer();
				FunctionalAcknowledgementGroupTrailer groupTrailer			   = new FunctionalAcknowledgementGroupTrailer();
				
				foreach(EdiSegment segment in _ediFunctionalAcknowledgement.Segments)
				{
					switch(segment.Header)
					{
						case "AK1":
							groupHeader = new FunctionalAcknowledgementGroupHeader();

							foreach(EdiElement element in segment.Elements)
							{
								switch(element.SegmentElementID)
								{
									case 1:
										groupHeader.IdCode = element.Content;
										break;
									case 2:
										groupHeader.ControlNumber = element.Content;
										break;
								}
							}

							acknowledgement.GroupHeader = groupHeader;
							break;
						case "AK2":
							// Each AK2 starts a new transaction, so notes from an earlier
							// transaction that had no AK5 are not carried over.
							transaction = new FunctionalAcknowledgementTransaction();
							transactionHeader = new FunctionalAcknowledgementTransactionHeader();

							foreach(EdiElement element in segment.Elements)
							{
								switch(element.SegmentElementID)
								{
									case 1:
										transactionHeader.IdCode = element.Content;
										break;
									case 2:
										transactionHeader.ControlNumber = element.Content;
										break;
								}
							}
							
							transaction.Header = transactionHeader;
							break;
						case "AK3":
							// Each AK3 starts a new notes group. The AK4 segments that follow add
							// element notes to it, and the next AK3 or AK5 attaches it to the
							// transaction.
							if(notesPending)
								transaction.Notes.Add(transactionNotes);
							transactionNotes = new FunctionalAcknowledgementTransactionNotes();
							notesPending = true;
							segmentNote      = new FunctionalAcknowledgementSegmentNote();
							
							foreach(EdiElement element in segment.Elements)
							{
								switch(element.SegmentElementID)
								{
									case 1:
										segmentNote.IdCode = element.Content;
										break;
									case 2:
										segmentNote.SegmentPosition = element.Content;
										break;
									case 3:
										segmentNote.LoopIdCode = element.Content;
										break;
									case 4:
										segmentNote.SyntaxErrorCode = element.Content;
										break;
								}
							}

							transactionNotes.SegmentNote = segmentNote;
							break;
						case "AK4":
							elementNote = new FunctionalAcknowledgementElementNote();

							foreach(EdiElement element in segment.Elements)
							{
								switch(element.SegmentElementID)
								{
									case 1:
										elementNote.SegmentPosition = element.Content;
										break;
									case 2:
										elementNote.ReferenceNumber = element.Content;
										break;
									case 3:
										elementNote.ErrorCode = element.Content;
										break;
									case 4:
										elementNote.BadDataElement = element.Content;
										break;
								}
							}

							transactionNotes.ElementNotes.Add(elementNote);
							break;
						case "AK5":
							// Runs even when no AK3 preceded it. In that case the transaction gets
							// the fresh notes object made at the start or at the previous AK5,
							// with no segment note assigned here. Example: AK2, AK3(a), AK4,
							// AK3(b), AK5 gives Notes [a with one element note, b].
							transaction.Notes.Add(transactionNotes);
							transactionNotes = new FunctionalAcknowledgementTransactionNotes();
							notesPending = false;
							transactionTrailer = new FunctionalAcknowledgementTransactionTrailer();
							
							foreach(EdiElement element in segment.Elements)
							{
								switch(element.SegmentElementID)
								{
									case 1:
										transactionTrailer.AcknowledgementCode = element.Content;
										break;
									case 2:
										transactionTrailer.SyntaxErrorCode1 = element.Content;
										break;
									case 3:
										transactionTrailer.SyntaxErrorCode2 = element.Content;
										break;
									case 4:
										transactionTrailer.SyntaxErrorCode3 = element.Content;
										break;
									case 5:
										transactionTrailer.SyntaxErrorCode4 = element.Content;
										break;
									case 6:
										transactionTrailer.SyntaxErrorCode5 = element.Content;
										break;
								}
							}
							
							transaction.Trailer = transactionTrailer;
							// The transaction is added only here, so its header, notes and trailer
							// must all be set before the AK5 arrives.
							acknowledgement.Transactions.Add(transaction);
							break;
						case "AK9":
							// A second AK9 replaces the first group trailer rather than adding to
							// it.
							groupTrailer = new FunctionalAcknowledgementGroupTrailer();
							
							foreach(EdiElement element in segment.Elements)
							{
								switch(element.SegmentElementID)
								{
									case 1:
										groupTrailer.GroupAcknowledgementCode = element.Content;
										break;
									case 2:
										groupTrailer.NumberIncludedTransactionSets = element.Content;
										break;
									case 3:
										groupTrailer.NumberReceivedTransactionSets = element.Content;
										break;
									case 4:
										groupTrailer.NumberAcceptedTransactionSets = element.Content;
										break;
									case 5:
										groupTrailer.ErrorCode1 = element.Content;
										break;
									case 6:
										groupTrailer.ErrorCode2 = element.Content;
										break;
									case 7:
										groupTrailer.ErrorCode3 = element.Content;
										break;
									case 8:
										groupTrailer.ErrorCode4 = element.Content;
										break;
									case 9:
										groupTrailer.ErrorCode5 = element.Content;
										break;
								}
							}
							acknowledgement.GroupTrailer = groupTrailer;
							break;
					}
				}
			}
			
			return acknowledgement;
		}
		

		/// <summary>
		/// Looks the level up by the enum's integer value and returns null when the collection is
		/// null or the key is absent. As a side effect it writes the level's Description onto the
		/// stored object, so every later lookup sees the same text.
		/// </summary>
		private EdiHierarchyLevel GetHierarchyLevel(Edi271HierarchyLevels hierarchyLevelID)
		{
			EdiHierarchyLevel hierarchyLevel = null;

			if(_hierarchyLevels != null)
			{
				int hierarchyLevelKey = (int)hierarchyLevelID;
				
				if(_hierarchyLevels.EdiHierarchyLevels.ContainsKey(hierarchyLevelKey))
				{
					hierarchyLevel = _hierarchyLevels.EdiHierarchyLevels[hierarchyLevelKey];
					hierarchyLevel.Description = this.GetHierarchyLevelDescription(hierarchyLevelID);
				}
			}

			return hierarchyLevel;
		}

		/// <summary>
		/// Only the four loops handled by the Get methods have a label; any other value yields an
		/// empty string.
		/// </summary>
		private string GetHierarchyLevelDescription(Edi271HierarchyLevels hierarchyLevelID)
		{
			string levelDescription = string.Empty;
			switch(hierarchyLevelID)
			{
				case Edi271HierarchyLevels.InformationSourceLoop:
					levelDescription = "2000A - Information Source Level";
					break;
				case Edi271HierarchyLevels.InformationReceiverLoop:
					levelDescription = "2000B - Information Receiver Level";
					break;
				case Edi271HierarchyLevels.SubscriberLoop:
					levelDescription = "2000C - Subscriber Level";
					break;
				case Edi271HierarchyLevels.DependentLoop:
					levelDescription = "2000D - Dependent Level";
					break;
			}
			return levelDescription;
		}


		
		
		#region ANSI/ASCII x12
		
		/// <summary>
		/// A new collection is always created, so no segments from a previous message remain.
		/// Content is assigned only for a non-empty message, which leaves the collection empty
		/// otherwise.
		/// </summary>
		protected void InitializeHierarchyLevels()
		{
			_hierarchyLevels = new EdiHierarchyLevelCollection();

			if(!_asciiMessage.Equals(string.Empty))
			{
				_hierarchyLevels.Content = _asciiMessage;
			}
		}

		protected void InitializeEdiFunctionalAcknowledgement()
		{
			_ediFunctionalAcknowledgement = new EdiFunctionalAcknowledgement();
            
			if( !_asciiMessage.Equals(string.Empty) )
			{
				_ediFunctionalAcknowledgement.Content = _asciiMessage;
			}
		}

		protected void InitializeEdiInterchangeAcknowledgement()
		{
			_ediInterchangeAcknowledgement = new EdiInterchangeAcknowledgement();

			if(!_asciiMessage.Equals(string.Empty))
			{
				_ediInterchangeAcknowledgement.Content = _asciiMessage;
			}
		}

		/// <summary>
		/// Called by the constructor and by the AsciiMessage setter, so the three parsers always
		/// reflect the current message text before ParseMessage reads them.
		/// </summary>
		protected void InitializeAnsiAsciiX12()
		{
			this.InitializeHierarchyLevels();
			this.InitializeEdiFunctionalAcknowledgement();
			this.InitializeEdiInterchangeAcknowledgement();
		}		
		
		#endregion
		#endregion
	}
}
