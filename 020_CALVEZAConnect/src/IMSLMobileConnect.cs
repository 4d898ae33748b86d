/*
 * Declares the COM interface through which clients call the connector: four methods that return
 * booleans and CheckConnectivity, which returns a text report. The fixed Guid keeps the interface
 * identity stable for COM clients.
 */
using System.Runtime.InteropServices;


namespace CALVEZAConnect
{
    [GuidAttribute("3F04286D-86CF-4C30-85E2-9FF7C0DA9DEB")]
    [ComVisible(true)]
    public interface IMSLMobileConnect
    {
        bool MobileAboutDialog_GotCalled(string SharedConnectionDataSource, string RegisteredName, string PracticeName, string DataBaseNameOrDataSetName, out string UserApiKey, out string UserPin);
        bool ProductSetupCompleted_PriorUserLogin(string SharedConnectionDataSource, string RegisteredName);
        bool PracticeName_ChangeOccured(string SharedConnectionDataSource, string NewPracticeName, string DataBaseNameOrDataSetName);
        bool IsServerReachableFromTheInternet(string SharedConnectionDataSource);
        string CheckConnectivity(string SharedConnectionDataSource, string RegisteredName, string PracticeName, string DataBaseNameOrDataSetName);

    }





}
