using System;
using System.Linq;
using BelriBex.Shared.DataAccess;
using System.Runtime.InteropServices;

namespace BelriBex.Common
{
    /// <summary>
    /// Retrieves info from Login.exe, meant to be implemented accross all CP1 apps.
    /// </summary>
    [Guid("6791B0F7-9536-4a22-94B8-D0CD0E2D899C"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    public interface IBelriBexInitializer : IBelriBexErrorable
    {
        /// <summary>
        /// Gets or sets the active BelriBex application; validation required.
        /// </summary>
        [DispId(1)]String ApplicationID { get; set; }

        /// <summary>
        /// Gets or sets the selected practice ID; validation required.
        /// </summary>
        [DispId(2)]String PracticeID { get; set; }

        /// <summary>
        /// Gets or sets the selected practice code; validation required.
        /// </summary>
        [DispId(3)]String PracticeTaxId { get; set; }

        /// <summary>
        /// Gets or sets the logged in practice username; validation required.
        /// </summary>
        [DispId(4)]String UserName { get; set; }

        /// <summary>
        /// Gets or sets the shared database connection string, validation required.
        /// </summary>
        [DispId(5)]String SharedDBConnectionString { get; set; }

        /// <summary>
        /// Gets or sets the selected practice database connection string, validation required.
        /// </summary>
        [DispId(6)]String PracticeDBConnectionString { get; set; }

        /// <summary>
        /// Gets or sets the serial number used to setup the PMX; validation required.
        /// </summary>
        [DispId(7)]String SerialNumber { get; set; }

        /// <summary>
        /// Gets the version of the application; validation required.
        /// </summary>
        [DispId(8)]String BuildPhase { get; set; }

        /// <summary>
        /// Returns true when ALL server connection strings, the practice ID, TaxID, user name, and serial number are valid.
        /// </summary>
        [DispId(9)]Boolean IsValid();

        /// <summary>
        /// Gets the initializer's BelriBexError or NullError if not error exists.
        /// </summary>
        [DispId(10)]BelriBexError Error { get; }

        /// <summary>
        /// Clears out the initializer's error.
        /// </summary>
        [DispId(11)]void ClearError();

        /// <summary>
        /// Determines whether the initializer's error is a NullError.
        /// </summary>
        [DispId(12)]Boolean HasError { get; }

        /// <summary>
        /// Copies one IBelriBexInitializer to another.
        /// 
        /// Maintains a password.
        /// </summary>
        [ComVisible(false)]void CopyTo(ref IBelriBexInitializer init);

        /// <summary>
        /// Validates both connection strings, as well as returns the result of whether they could be confirmed.
        /// 
        /// Does not attempt to write to the DB's.
        /// </summary>
        [DispId(13)]Boolean ValidateDBConnectionStrings();

        /// <summary>
        /// Stores an interface that prevents us from knowing the database type used in the shared database connection string.
        /// 
        /// Returns null if the connection string could not be found.
        /// 
        /// This function may not be able to work with current VBScript in the Management Console, there is no fallback in the event the above is true.
        /// </summary>
        /// <returns>Returns the database provider created from the connection string.</returns>
        [ComVisible(false)]DatabaseProvider GetDatabaseProvider();

        /// <summary>
        /// Gets or sets the current app's version.
        /// </summary>
        [DispId(14)]String ApplicationVersion { get; set; }

        /// <summary>
        /// Appends the version number to the existing app data directory.
        /// </summary>
        [ComVisible(false)]String ApplicationDataDirectory { get; }

        /// <summary>
        /// Returns the Error message if IsValid wasn't, combined with the database connection string verification, because that isn't verified inside IsValid.
        /// </summary>
        [ComVisible(false)]String ValidationErrorMessage { get; set; }

        /// <summary>
        /// Releases all resources used by the initializer including each error message, it's error, as well as the database connection strings and practice infor properties.
        /// </summary>
        [DispId(15)]void Dispose();

        /// <summary>
        /// Gets or sets the permission for an add operation, granular, but with UI will become global.
        /// 
        /// Default is true, to can add will be stored in the application settings and have the ICrossProdcutInitialzier value assigned after validation.
        /// </summary>
        [DispId(16)]Boolean CanAdd { get; set; }

        /// <summary>
        /// Gets or sets the permission for an edit operation, granular, but with UI will become global.
        /// 
        /// Default is true, to can edit will be stored in the application settings and have the ICrossProdcutInitialzier value assigned after validation.
        /// </summary>
        [DispId(17)]Boolean CanEdit { get; set; }

        /// <summary>
        /// Gets or sets the permission for a delete operation, granular, but with UI will become global.
        /// 
        /// Default is true, to can delete will be stored in the application settings and have the ICrossProdcutInitialzier value assigned after validation.
        /// </summary>
        [DispId(18)]Boolean CanDelete { get; set; }

        /// <summary>
        /// Gets and sets the selected payer id.  Used as a patch so we don't need to front load all payers.
        /// </summary>
        [DispId(19)]String SelectedPayerId { get; set; }

        /// <summary>
        /// Cleans out old, unneeded settings.
        /// </summary>
        [DispId(20)]Boolean CleanUpYourJunk();

        /// <summary>
        /// Gets or sets the password that should be stored globally.
        /// This is a backport for the last CP1 part of the 271 integration which requires the password for joining practice to 271 with Integrated.
        /// </summary>
        [DispId(21)]String UserPassword { get; set; }
    }
}
