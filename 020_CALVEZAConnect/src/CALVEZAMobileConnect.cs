/*
 * Exposes a COM-visible bridge that forwards mobile-setup events from a host application to the
 * API class and returns booleans or a status report instead of throwing. Every public method first
 * calls SetupLoggingIfNotSetup and then HasConnectivity. HasConnectivity probes the server named
 * in the shared connection string on the internal port and, on success, points the API at that IP
 * and port; only after that is the matching API call made. Any exception is logged and turned into
 * false. CheckConnectivity chains three of these methods into a text report, and the logger and
 * network flag are created once per instance and reused.
 */
using Dalledex.CALVEZA.Api;
using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using Yaulw.Net;
using Yaulw.File;
using System.Net;


namespace CALVEZAConnect
{
	/// <summary>
	/// With ClassInterfaceType.None no class interface is generated, so COM clients reach these
	/// members through IMSLMobileConnect; the fixed Guid keeps the COM class identity stable.
	/// </summary>
	[ClassInterface(ClassInterfaceType.None)]
	[ComVisible(true)]
	[GuidAttribute("803E5D8F-FD6D-4CC8-9DD7-0A2322C565AE")]    
	public class CALVEZAMobileConnect : IMSLMobileConnect
	{
         #region Private Stuffs

	    /// <summary>
	    /// TCP port probed by HasConnectivity and passed to API.SetNetworkSettings when the probe
	    /// succeeds.
	    /// </summary>
	    internal const int INTERNAL_CHANNEL_PORT = 1945;
        /// <summary>
        /// Whether this host name resolves sets IsRunningOnSynoLinNetwork, which is passed to the
        /// logger when it is created.
        /// </summary>
        internal const string VALVAREN_HOST_TO_CHECK_ON_VALVAREN_NETWORK = "ndh1fs01.corp.example";

        LoggerQuick _log;
        /// <summary>
        /// Lazily sets up state shared by all methods. The network check runs once per instance,
        /// guarded by DidWeCheckForSynoLinNetwork, and must come before the logger is created
        /// because its result goes to the LoggerQuick constructor. Every public method calls this
        /// first, since _log starts out null.
        /// </summary>
        private void SetupLoggingIfNotSetup() 
        {
            if (!DidWeCheckForSynoLinNetwork)
            {
                IsRunningOnSynoLinNetwork = IPHostHelper.CanResolveHost(VALVAREN_HOST_TO_CHECK_ON_VALVAREN_NETWORK, true);
                DidWeCheckForSynoLinNetwork = true;
            }

            if (_log == null)
			    _log = new LoggerQuick("CALVEZAConnect", IsRunningOnSynoLinNetwork);
        }

        /// <summary>
        /// Both are set only in SetupLoggingIfNotSetup; the separate flag lets a false result count
        /// as already checked, so resolution is not retried on every call.
        /// </summary>
        bool IsRunningOnSynoLinNetwork;
        bool DidWeCheckForSynoLinNetwork;

        /// <summary>
        /// Resolves the server from the connection string and probes it on INTERNAL_CHANNEL_PORT.
        /// On success it sets the API's target IP and port, which the API calls made afterwards by
        /// the public methods rely on. On failure it only logs and returns false, so no new network
        /// settings are applied.
        /// </summary>
        private bool HasConnectivity(string SharedConnectionDataSource)
        {
            #region check to make sure we have connection

            SetupLoggingIfNotSetup();
            _log.Info("HasConnectivity called");
            _log.Debug("With the following SharedConnectionString {0}", SharedConnectionDataSource);

            // The host part is taken from the connection string and resolved to one IP; that IP is
            // logged and, on success, handed to the API as a string.
            string ServerName = IPHostHelper.GetServerNameFromAConnectionString(SharedConnectionDataSource);
            IPAddress ip = IPHostHelper.GetIpForHost(ServerName);

            _log.Info("Determined the following Host:{0} and IP:{1}", ServerName, ip.ToString());

            //now we have the ip lets see if we can reach the server on our internal api port
            bool bRet = IPHostHelper.HasConnectivity(SharedConnectionDataSource, INTERNAL_CHANNEL_PORT); 
            
            // The probe itself is given the full connection string and the port, not the resolved
            // IP.
            if (bRet)
            {
                API.SetNetworkSettings(ip.ToString(), INTERNAL_CHANNEL_PORT);                
                _log.Info("Network Connectivity to Dalledex.CALVEZA Service was established on IP:{0} and Internal Port:{1}", ip, INTERNAL_CHANNEL_PORT);
            }
            else 
            {
                // Logs the general HasConnection result next to the failed target IP and port.
                _log.Error("Network Connectivity to Dalledex.CALVEZA Service could not be established to IP:{0} and Internal Port:{1} HasConnection={2}", 
                    ip, INTERNAL_CHANNEL_PORT, Yaulw.Net.IPHostHelper.HasConnection());

            }

            return bRet;
            #endregion
        }

        #endregion


		#region IMSLMobileConnect Members

		/// <summary>
		/// Returns the API's result only after HasConnectivity succeeds; a failed probe or any
		/// exception yields false. UserApiKey and UserPin are set to empty strings before the try,
		/// so they are assigned on every exit, and the API fills them by ref only on the connected
		/// path.
		/// </summary>
		public bool MobileAboutDialog_GotCalled(string SharedConnectionDataSource, string RegisteredName, string PracticeName, string DataBaseNameOrDataSetName, out string UserApiKey, out string UserPin)
		{
            SetupLoggingIfNotSetup();
            _log.Info("MobileAboutDialog_GotCalled Called");
            _log.Debug("With the following SharedConnectionDataSource:{0},RegisteredName:{1},PracticeName:{2},DataBaseOrDataSetName:{3}",
                    SharedConnectionDataSource, RegisteredName, PracticeName, DataBaseNameOrDataSetName);

            UserApiKey = string.Empty;
            UserPin = string.Empty;

            try
            {
               
                if (HasConnectivity(SharedConnectionDataSource))
                {
                    bool bRetVal = API.MobileAboutDialog_GotCalled(SharedConnectionDataSource, RegisteredName, PracticeName, DataBaseNameOrDataSetName, ref UserApiKey, ref UserPin);
                    if (bRetVal)
                    {
                        _log.Info("MobileAboutDialog_GotCalled returns true");
                    }
                    else
                    {
                        _log.Info("MobileAboutDialog_GotCalled returns false");
                    }

                    return bRetVal;
                }
            }
            catch (System.Exception ex)
            {           
                // Only the message is logged, and the caller just sees false.
                _log.Error("Exception Thrown {0}", ex.Message);
            }

            // Reached both when the connectivity probe fails and after a caught exception.
            _log.Info("MobileAboutDialog_GotCalled returns false");

            return false;
 		}
 
 		
		/// <summary>
		/// Same probe-then-call pattern, returning false for no connectivity or an exception;
		/// CheckConnectivity uses it as its first check.
		/// </summary>
		public bool ProductSetupCompleted_PriorUserLogin(string SharedConnectionDataSource, string RegisteredName)
		{
            SetupLoggingIfNotSetup();
            _log.Info("ProductSetupCompleted_PriorUserLogin Called");
            _log.Debug("With the following SharedConnectionDataSource:{0},RegisteredName:{1}",SharedConnectionDataSource, RegisteredName);

            try
            {
                if (HasConnectivity(SharedConnectionDataSource))
                {
				    bool bRetval = API.ProductSetupCompleted_PriorUserLogin(SharedConnectionDataSource, RegisteredName);

                    if (bRetval)
                    {
                        _log.Info("ProductSetupCompleted_PriorUserLogin returns true");
                    }
                    else
                    {
                        _log.Info("ProductSetupCompleted_PriorUserLogin returns false");
                    }

                    return bRetval;		

                }
            }
            catch (System.Exception ex)
            {
                _log.Error("Exception Thrown {0}", ex.Message);
            }

            _log.Info("ProductSetupCompleted_PriorUserLogin returns false");

            return false; 
		}
 
		
		/// <summary>
		/// Forwards a practice name change to the API under the same probe-then-call,
		/// false-on-failure pattern; CheckConnectivity does not call it.
		/// </summary>
		public bool PracticeName_ChangeOccured(string SharedConnectionDataSource, string NewPracticeName, string DataBaseNameOrDataSetName)
		{
            SetupLoggingIfNotSetup();
            _log.Info("PracticeName_ChangeOccured Called");
            _log.Debug("With the following SharedConnectionDataSource:{0},NewPracticeName:{1},DataBaseOrDataSetName:{2}",
                    SharedConnectionDataSource, NewPracticeName, DataBaseNameOrDataSetName);

            try
            {
                if (HasConnectivity(SharedConnectionDataSource))
                {
                    
				    bool bRetval = API.PracticeName_ChangeOccured(SharedConnectionDataSource, NewPracticeName, DataBaseNameOrDataSetName);

                    if (bRetval)
                    {
                        _log.Info("PracticeName_ChangeOccured returns true");
                    }
                    else
                    {
                        _log.Info("PracticeName_ChangeOccured returns false");
                    }

                    return bRetval;                   
                }
            }
            catch (System.Exception ex)
            {
                _log.Error("Exception Thrown {0}", ex.Message);
            }

            _log.Info("PracticeName_ChangeOccured returns false");

            return false; 
		}

		/// <summary>
		/// Third step of CheckConnectivity; the answer comes from the API, which is called only
		/// after the probe of the internal port has passed.
		/// </summary>
		public bool IsServerReachableFromTheInternet(string SharedConnectionDataSource)
		{
            SetupLoggingIfNotSetup();
            _log.Info("IsServerReachableFromTheInternet Called");
            _log.Debug("With the following SharedConnectionDataSource:{0}", SharedConnectionDataSource);

            try
            {
                if (HasConnectivity(SharedConnectionDataSource))
                {
				    bool bRetVal = API.IsServerReachableFromTheInternet(SharedConnectionDataSource);

                    if (bRetVal)
                    {
                        _log.Info("IsServerReachableFromTheInternet returns true");
                    }
                    else
                    {
                        _log.Info("IsServerReachableFromTheInternet returns false");
                    }

                    return bRetVal;		
                }
            }
            catch (System.Exception ex)
            {
                _log.Error("Exception Thrown {0}", ex.Message);
            }

            _log.Info("IsServerReachableFromTheInternet returns false");

            return false; 
		}

        #region CheckConnectivity
        /// <summary>
        /// Outcome of one check; Skipped marks a check that never ran because an earlier one
        /// failed.
        /// </summary>
        enum Checks 
        { 
            Skipped, 
            Passed, 
            Failed
        }

		/// <summary>
		/// Runs the checks in order, each only if the previous one passed, and formats the outcomes
		/// into three newline-terminated lines. Each called method does its own HasConnectivity
		/// probe, so a full pass probes the server three times. For example, if
		/// ProductSetupCompleted_PriorUserLogin returns true and MobileAboutDialog_GotCalled
		/// returns false, the report reads Passed, Failed, Skipped. The key and PIN returned by the
		/// second check are discarded.
		/// </summary>
		public string CheckConnectivity(string SharedConnectionDataSource, string RegisteredName, string PracticeName, string DataBaseNameOrDataSetName)
		{
            SetupLoggingIfNotSetup();
            _log.Info("CheckConnectivity Called");
            _log.Debug("With the following SharedConnectionDataSource:{0},RegisteredName:{1},PracticeName:{2},DataBaseOrDataSetName:{3}",
                    SharedConnectionDataSource, RegisteredName, PracticeName, DataBaseNameOrDataSetName);

            
            //compose the return value which has a string showing the results of our 3 checks 
           StringBuilder os = new StringBuilder();
           // The {0} to {2} placeholders are filled by string.Format below, in check1 to check3
           // order.
           os.Append("Checking connectivity to 'Mobile Service': {0}\n");
           os.Append("Checking outgoing connectivity: {1}\n");
           os.Append("Checking incoming connectivity: {2}\n");

           // All start as Skipped, so any check that is never reached keeps that value.
           Checks check1 = Checks.Skipped; 
            Checks check2 = Checks.Skipped; 
            Checks check3 = Checks.Skipped;

            string UserApiKey;
            string UserPin;

            //now let's compose the connectivity checks we performed
            if (ProductSetupCompleted_PriorUserLogin(SharedConnectionDataSource, RegisteredName))
            {
                check1 = Checks.Passed;

                if (MobileAboutDialog_GotCalled(SharedConnectionDataSource, RegisteredName, PracticeName, DataBaseNameOrDataSetName, out UserApiKey, out UserPin))
                {
                    check2 = Checks.Passed;
                    if (IsServerReachableFromTheInternet(SharedConnectionDataSource))
                    {
                        check3 = Checks.Passed;
                    }
                    else
                    {
                        check3 = Checks.Failed;
                    }
                }
                else
                {   
                    check2 = Checks.Failed;
                }
            }
            else
            {
                check1 = Checks.Failed;
            }


            // Enum ToString yields the member names, so each line ends in Skipped, Passed or
            // Failed.
            string sRetVal = string.Format(os.ToString(),
                            check1.ToString(),
                            check2.ToString(),
                            check3.ToString()
                        );
            _log.Info("CheckConnectivity returns string:{0}", sRetVal);

            return sRetVal;
 		}

        #endregion


        /// <summary>
        /// Asks the API to update the service only when the probe succeeds. It returns nothing, so
        /// a failed probe or an exception shows up only in the log. It is not a member of
        /// IMSLMobileConnect.
        /// </summary>
        public void UpdateServiceIfNeeded(string SharedConnectionDataSource)
        {
            SetupLoggingIfNotSetup();
            _log.Info("UpdateServiceIfNeeded");
            _log.Debug("With the following SharedConnectionDataSource:{0}", SharedConnectionDataSource);

            try
            {

                    if (HasConnectivity(SharedConnectionDataSource)) 
                    {
                        Dalledex.CALVEZA.Api.API.UpdateServiceIfNeeded();
                    }
               
            }
            catch (System.Exception ex)
            {
                _log.Error("Exception Thrown {0}", ex.Message);
 
            }
        }

        #endregion    
}

}
