-- Stand-in for the stored procedures of the practice database (SQL Server) that the program calls.
-- Bodies are written from what the callers pass and read; they run on the stand-in's SQLite
-- through the same T-SQL rewriting as the program's own SQL.

-- 005 SmartScreens.vb ScreenDetail.Save: stores one field of a smart screen.
CREATE PROCEDURE dbo.sp_InsertScreenFields @ScreenID int, @FieldID int, @TableType int, @SortOrder int, @Name varchar(50),
  @Type int, @Length int, @Valid varchar(255), @Prompt varchar(100) AS
INSERT INTO ScreenFields (ScreenID, FieldID, TableType, SortOrder, Name, Type, Length, Valid, Prompt)
VALUES (@ScreenID, @FieldID, @TableType, @SortOrder, @Name, @Type, @Length, @Valid, @Prompt)
GO

-- 012 RulesManager.cs GetDataReaderForIDSet: the ID sets of one type and code, for the rules to choose from.
CREATE PROCEDURE dbo.rul_GetIDCollection_By_Type_ForEDI @edi_code varchar(30), @idType int, @facility varchar(20),
  @insuranceCategory varchar(20), @insurance varchar(20), @providerCode varchar(20) AS
SELECT ID, [ID Type], Code, [Insurance Code], [Ins Category], [Facility Code], [Provider Code]
FROM rul_IDSet WHERE [ID Type] = @idType AND Code = @edi_code ORDER BY ID
GO

-- 012 RulesManager.cs GetDataFromDatabase: the ID sets that fit a provider, facility and payer
-- (a blank column fits any value), with their identifiers for the rules (RuleIDSetCollection).
CREATE PROCEDURE dbo.rul_GetIDCollection_ForEDI @facility varchar(20), @insuranceCategory varchar(20), @insurance varchar(20),
  @provider varchar(20) AS
SELECT ID, [ID Type], Code, [Insurance Code], [Ins Category], [Facility Code], [Provider Code], NPI, [Taxonomy Code], [Tax ID]
FROM rul_IDSet
WHERE ISNULL([Provider Code], '') IN ('', @provider) AND ISNULL([Facility Code], '') IN ('', @facility)
  AND ISNULL([Insurance Code], '') IN ('', @insurance) AND ISNULL([Ins Category], '') IN ('', @insuranceCategory)
ORDER BY ID
GO

-- 012 RulesManager.cs GetIDSet: the identifiers of one ID set, with the practice set's as fallbacks.
CREATE PROCEDURE dbo.rul_GetID_ForEDI @edi_ID int, @practice_ID int AS
SELECT s.NPI, s.[Taxonomy Code], s.[Tax ID], s.SSN,
  p.NPI AS practice_NPI, p.[Tax ID] AS practice_TaxID, p.[Taxonomy Code] AS practice_Taxonomy
FROM (SELECT 1 AS one) k LEFT JOIN rul_IDSet s ON s.ID = @edi_ID LEFT JOIN rul_IDSet p ON p.ID = @practice_ID
GO

-- 012 RulesManager.cs GetRuleAddressCollection: the addresses of the provider, facility, referring
-- physician and payer; the caller keys them by AddressType.
CREATE PROCEDURE dbo.rul_GetAddressCollection_ForEDI @provider varchar(20), @facility varchar(20), @refPhys varchar(20),
  @insurance varchar(20) AS
SELECT AddressType, Name, Last_Name, First_Name, Middle_Name, Address_1, Address_2, City, State, Zip, Entity_Type
FROM rul_Address WHERE OwnerCode <> '' AND OwnerCode IN (@provider, @facility, @refPhys, @insurance)
GO

-- 012 Edi271DataAccess.cs SelectEdiCodeDescriptions: every X12 code description, for the 271 formatters.
CREATE PROCEDURE dbo.edi_SelectEdiCodeDescriptions AS
SELECT CodeListID, Code, Description FROM EdiCodeDescriptions ORDER BY CodeListID, Code
GO
