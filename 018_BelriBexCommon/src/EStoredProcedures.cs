using System;
using System.Linq;

namespace BelriBex.Common
{
    /// <summary>
    /// Stores the name strings of the Stored Procedures contained in the cps_shared and cps_practice databases.
    /// </summary>
    public struct EStoredProcedures
    {
        /// <summary>
        /// A stored procedure that used to be in the cps_practice database, may no longer be used.
        /// </summary>
        public const String GET_TABLE_USERS = "sp_mgGetTableUsers";

        /// <summary>
        /// A stored procedure that used to be in the cps_practice database to count the number of tables logged in.  May no longer be used.
        /// </summary>
        public const String GET_USER_TABLES = "sp_mgGetUserTables";

        /// <summary>
        /// A stored procedure used for getting count of appointments in the tblAppt table of the cps_practice database.
        /// </summary>
        public const String COUNT_ANY_APPOINTMENTS = "sp_mcpCountAnyAppointments";

        /// <summary>
        /// A stored procedure used for getting count of appointments in the tblAppt table of the cps_practice database with a specific appointment status.
        /// 
        /// An appointment status of 0.
        /// </summary>
        public const String COUNT_APPOINTMENTS = "sp_mcpCountAppointments";

        /// <summary>
        /// A stored procedure used for getting count of appointments in the tblAppt table of the cps_practice database with a specific appointment status.
        /// 
        /// An appointment status of 2.
        /// </summary>
        public const String COUNT_BEING_SEEN_APPOINTMENTS = "sp_mcpCountBeingSeenAppointments";

        /// <summary>
        /// A stored procedure used for getting count of appointments in the tblAppt table of the cps_practice database with a specific appointment status.
        /// 
        /// An appointment status of 5.
        /// </summary>
        public const String COUNT_CANCELLED_APPOINTMENTS = "sp_mcpCountCancelledAppointments";

        /// <summary>
        /// A stored procedure used for getting count of appointments in the tblAppt table of the cps_practice database with a specific appointment status.
        /// 
        /// An appointment status of 3.
        /// </summary>
        public const String COUNT_CHECKED_IN_APPOINTMENTS = "sp_mcpCountCheckedinAppointments";

        /// <summary>
        /// A stored procedure used for getting count of appointments in the tblAppt table of the cps_practice database with a specific appointment status.
        /// 
        /// An appointment status of 4.
        /// </summary>
        public const String COUNT_CHECKED_OUT_APPOINTMENTS = "sp_mcpCountCheckedoutAppointments";

        /// <summary>
        /// A stored procedure used for getting count of appointments in the tblAppt table of the cps_practice database with a specific appointment status.
        /// 
        /// An appointment status of 1.
        /// </summary>
        public const String COUNT_CONFIRMED_APPOINTMENTS = "sp_mcpCountConfirmedAppointments";

        /// <summary>
        /// A stored procedure used for getting count of appointments in the tblAppt table of the cps_practice database with a specific appointment status.
        /// 
        /// An appointment status of 6.
        /// </summary>
        public const String COUNT_MISSED_APPOINTMENTS = "sp_mcpCountMissedAppointments";

        /// <summary>
        /// A stored procedure used for getting count of appointments in the tblAppt table of the cps_practice database with a specific appointment status.
        /// 
        /// An appointment status of 7.
        /// </summary>
        public const String COUNT_RESCHEDULED_APPOINTMENTS = "sp_mcpCountRescheduledAppointments";

        /// <summary>
        /// A stored procedure used for getting count of appointments in the tblAppt table of the cps_practice database with a specific appointment status.
        /// 
        /// An appointment status of 8.
        /// </summary>
        public const String COUNT_UNCONFIRMED_APPOINTMENTS = "sp_mcpCountUnconfirmedAppointments";

        /// <summary>
        /// A stored procedure that grabs the earliest date and latest dates in a specific range from the tblAppt table of the cps_practice database.
        /// </summary>
        public const String GET_DATE_TIMES = "sp_mcpGetDateTimes";

        /// <summary>
        /// A stored procedure that gets the number of claims in a specific range from the tblPayment table of the cps_practice database.
        /// </summary>
        public const String CLAIM_COUNT = "sp_mcpClaimCount";

        /// <summary>
        /// A stored procedure that gets the total amount of claims in a specific range from the tblPayment table of the cps_practice database.
        /// </summary>
        public const String CLAIM_TOTAL = "sp_mcpClaimTotal";

        /// <summary>
        /// A stored procedure that gets the total charges in a specific range from the tblCharge table of the cps_practice database.
        /// </summary>
        public const String CHARGE_TOTAL = "sp_mcpChargeTotal";

        /// <summary>
        /// A stored procedure that gets the total amount of payments in a specific range from the tblPayment table of the cps_practice database.
        /// </summary>
        public const String PAYMENT_TOTAL = "sp_mcpPaymentTotal";

        /// <summary>
        /// A stored procedure that gets the total amount of adjustments in a specific range from the tblPayment table of the cps_practice database.
        /// </summary>
        public const String ADJUSTMENT_TOTAL = "sp_mcpAdjustmentTotal";

        /// <summary>
        /// A stored procedure that gets the total amount of withholdings in a specific range from the tblPayment table of the cps_practice database.
        /// </summary>
        public const String WITHHOLD_TOTAL = "sp_mcpWithholdTotal";

        /// <summary>
        /// A stored procedure that gets the total amount of products in a specific range from the tblChargeProd table of the cps_practice database.
        /// </summary>
        public const String CHARGE_PROD_TOTAL = "sp_mcpChargeProdTotal";

        /// <summary>
        /// A stored procedure that gets the total amount of insurance payments in a specific range from the tblPayment table of the cps_practice database.
        /// </summary>
        public const String INS_PAYMENT_TOTAL = "sp_mcpInsPaymentTotal";

        /// <summary>
        /// A stored procedure that gets the total amount of insurance products chard in a specific range from the tblChargeProd table of the cps_practice database.
        /// </summary>
        public const String CHARGE_INS_PROD_TOTAL = "sp_mcpChargeProdInsProdTotal";

        /// <summary>
        /// A stored procedure that gets the total amount of patient payments in a specific range from the tblPayment table of the cps_practice database.
        /// </summary>
        public const String PATIENT_PAYMENT_TOTAL = "sp_mcpPatPaymentTotal";

        /// <summary>
        /// A stored procedure that gets the total amount of patient product charges in a specific range from the tblChargeProd table of the cps_practice database.
        /// </summary>
        public const String CHARGE_PAT_PROD_TOTALS = "sp_mcpChargePatProdTotal";

        /// <summary>
        /// A stored procedure that gets the total amount of co-payments in a specific range from the tblPayment table of the cps_practice database.
        /// </summary>
        public const String PAT_COPAY_TOTAL = "sp_mcpPatCopayTotal";

        /// <summary>
        /// A stored procedure that calculates the accounts receivable.
        /// </summary>
        public const String ACCOUNTS_RECEIVABLE = "sp_mcpAccountsReceivable";

        /// <summary>
        /// A stored procedure that calculates the net effect of accounts receivables.
        /// </summary>
        public const String NET_EFFECT_ON_AR = "sp_mcpNetEffectonAR";

        /// <summary>
        /// A stored procedure that calculates the average time to receive payment for items.
        /// </summary>
        public const String COLLECTION_PERIOD = "sp_mcpCollectionPeriod";

        /// <summary>
        /// A stored procedure that calculates the average time to receive cash payment for items.  No longer used.
        /// </summary>
        public const String PATIENT_CASH_PAYMENTS = "sp_mcpPatCashPayments";

        /// <summary>
        /// A stored procedure that calculates the average time to receive payment with checks for items.  No longer used.
        /// </summary>
        public const String PATIENT_CHECK_PAYMENTS = "sp_mcpPatCheckPayments";

        /// <summary>
        /// A stored procedure that calculates the average time to receive payment with a credit card for items.  No longer used.
        /// </summary>
        public const String PATIENT_CC_PAYMENTS = "sp_mcpPatCCPayments";

        /// <summary>
        /// A stored procedure that calculates the average time for a patient to wait to see the doctor.
        /// </summary>
        public const String AVG_WAIT_TIME = "sp_mcpAvgWaitTime";

        /// <summary>
        /// A stored procedure that calculates the average time for a doctor to see a patient.
        /// </summary>
        public const String AVG_SEEN_TIME = "sp_mcpAveSeenTime";

        /// <summary>
        /// A stored procedure that calculates the average length of time for a patients's appointment.
        /// </summary>
        public const String AVG_APP_LENGTH = "sp_mcpAvgAppLength";

        /// <summary>
        /// A stored procedure that calculates the total amount of claims that have a zero amount of patient balance and a non-zero amount of insurance balance.
        /// </summary>
        public const String TOTAL_OUTSTANDING_CLAIMS = "sp_mcpTotalOutstandingClaims";

        /// <summary>
        /// A stored procedure that calculates the total amount of statements.
        /// </summary>
        public const String STATEMENT_COUNT = "sp_mcpStmtCount";

        /// <summary>
        /// A stored procedure that calculates the total dollar amount of outstanding items.
        /// </summary>
        public const String STATEMENT_TOTAL = "sp_mcpStmtTotal";

        /// <summary>
        /// A stored procedure that calculates the number of active patients.
        /// </summary>
        public const String ACTIVE_PATIENTS = "sp_mcpActivePatients";

        /// <summary>
        /// A stored procedure that calculates the amount of statements.
        /// </summary>
        public const String COLLECTION_COUNT = "sp_mcpCollectionCount";

        /// <summary>
        /// A stored procedure that calculates the dollar amount of statements.
        /// </summary>
        public const String COLLECTION_TOTAL = "sp_mcpCollectionTotal";
    }
}
