Option Compare Text

Imports System.Runtime.InteropServices
Imports Mellaria.SAF.ServFunctions
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFParamsTypeLib

''' <summary>
''' COM-visible wrapper around an ISAFObject supplied by the connection. ClassInterfaceType.None
''' with ComDefaultInterface means COM clients see only ISAFObject. The Private ISAFObject_ members
''' are reachable only through that interface. COM clients create the class by the ProgId, so
''' changing it breaks existing callers. Apart from the UpdateCheckDeleteList command, SAFType,
''' IsValid, the Field setter and a few attributes, every member forwards to mData unchanged.
''' </summary>
<ComDefaultInterface(GetType(ISAFObject)), _
ComVisible(True), _
ClassInterface(ClassInterfaceType.None), _
ProgId("SAFCheckDelete_NET.SAFCheckDelete")> _
Public Class SAFCheckDelete
    Implements ISAFObject

    ''' <summary>
    ''' Connection used for the direct SQL, for new params sets and for creating mData. It is set
    ''' only through the SAFConnect property.
    ''' </summary>
    Private mSAFConnect As ISAFConnect
    ''' <summary>
    ''' Inner data object that holds the SAFCheckDelete rows. It is created once, on the first
    ''' SAFConnect assignment, and stays Nothing until then.
    ''' </summary>
    Private mData As ISAFObject
    ''' <summary>
    ''' Set and returned only by the Parent property. Execute, the direct SQL, InitFields and the
    ''' forwarders never read it, so assigning it before or after SAFConnect changes nothing about
    ''' how mData is built or what the rebuild writes.
    ''' </summary>
    Private mParent As ISAFObject

    ''' <summary>
    ''' Error text copied from mData by IsValid and returned for SAFErrorDescription. It is empty until the
    ''' first failed check.
    ''' </summary>
    Private mErrorDescription As String = ""

    ''' <summary>
    ''' Progress callback taken from the "Callback" param. It stays set between calls on the same
    ''' instance.
    ''' </summary>
    Private mCB As ISAFCallback

    ''' <summary>
    ''' Running count of rows written while a callback is set. It starts at 0 and is never reset.
    ''' </summary>
    Private mCounter As Integer

    ''' <summary>
    ''' Writes one row saying that column linkName of table tableName refers to the record type
    ''' sysName. Nothing checks for an identical existing row, so calling it twice with the same
    ''' three names leaves two rows.
    ''' </summary>
    Private Sub LMap(ByVal sysName As String, ByVal tableName As String, _
                     ByVal linkName As String)

        ' Rows are counted only while a callback is set. Without one, mCounter stays where it was
        ' and no message is sent.
        If Not mCB Is Nothing Then
            ' The check uses the count before the increment, so messages go out on the 1st, 101st,
            ' 201st row and so on. GenCheckDeleteList writes 1179 rows, and mCounter starts at 0,
            ' so a first run sends 12 Info messages, at counts 0 through 1100. mCounter is never
            ' reset. On a second run on the same instance the count starts at 1179, so the first
            ' Info message comes at 1200, on the 22nd row. The count depends on the rows, not on
            ' their content, so adding or removing LMap calls moves where the messages fall.
            If (mCounter Mod 100) = 0 Then
                ' Every Notify call in this class passes 1 as the first argument and the same
                ' message text. Info passes Nothing as its last argument, while Start and End in
                ' UpdateCheckDeleteList pass 30. A callback that reads the last argument therefore
                ' sees a number only on the two outer messages.
                mCB.Notify(1, enuSAFNotifies.SAFNotify_Info, _
                       "Tabeli seoste kontrolli nimekiri...", Nothing)
            End If
            ' The increment comes after the check, so the row that triggers a message is counted
            ' only after the message is sent. For example, the row taken at count 100 sends a
            ' message and leaves mCounter at 101. At 1179 rows a run, one instance would need
            ' about 1.82 million rebuilds with a callback set before the Integer reached its upper
            ' limit of 2147483647.
            mCounter += 1
        End If
        ' Each name is sent as an N'...' literal so non-ASCII text stays Unicode. Every single
        ' quote is doubled first so it cannot close the literal early; the name a'b is sent as
        ' N'a''b'. The names in GenCheckDeleteList contain no quotes, so for them Replace changes
        ' nothing. Each row costs one ExecuteSQL call. No transaction is opened here and no error
        ' is caught. The insert lists only SAFType, TableName and LinkName by name, so column
        ' order in InitFields does not matter. ID and SYS_FLAGS, both declared no-null in
        ' InitFields, get no value from this statement.
        mSAFConnect.ExecuteSQL("insert into SAFCheckDelete " & _
                              "(SAFType, TableName, LinkName) values " & _
                              "(N'" & Replace(sysName, "'", "''") & "', N'" & Replace(tableName, "'", "''") & _
                              "', N'" & Replace(linkName, "'", "''") & "')", 0)

    End Sub

    ''' <summary>
    ''' Writes the full reference list, one LMap call per referenced type, table and column, 1179 in
    ''' all. UpdateCheckDeleteList deletes every row before calling this, so a reference with no
    ''' call here has no row after the next rebuild. Calls are grouped by referenced type. Their
    ''' order does not change which rows exist, only which rows trigger progress messages.
    ''' </summary>
    Private Sub GenCheckDeleteList()

        ' WRSchedule points to WRShift through two columns, so it appears twice. Wherever one
        ' table references a type through more than one column, each column needs its own call.
        Call LMap("WRShift", "WRSchedule", "IDWRSHIFT")
        Call LMap("WRShift", "WRSchedule", "IDPREHOLIDAYSHIFT")
        Call LMap("WRShift", "WRScheduleRow", "IDWRSHIFT")
        ' WRScheduleRec holds two WRShift columns, IDPLANNEDSHIFT and IDWRSHIFT, so it gets two
        ' rows. WRScheduleRow holds only IDWRSHIFT and gets one. The same column name recurs
        ' across tables, so the three IDWRSHIFT rows for WRSchedule, WRScheduleRow and
        ' WRScheduleRec differ only in TableName.
        Call LMap("WRShift", "WRScheduleRec", "IDPLANNEDSHIFT")
        Call LMap("WRShift", "WRScheduleRec", "IDWRSHIFT")
        ' WRSchedule is both a referencing table in the WRShift rows and a referenced type here.
        ' Each row records one direction only: these two rows say that WRSchedulePerson and
        ' WRPerson hold IDWRSCHEDULE, and nothing here records that WRSchedule holds IDWRSHIFT.
        Call LMap("WRSchedule", "WRSchedulePerson", "IDWRSCHEDULE")
        Call LMap("WRSchedule", "WRPerson", "IDWRSCHEDULE")
        ' GRReport and SAFShortcut reference both WQStatement and WQList, each through its own
        ' column. A table can appear under several referenced types, and each pair of type and
        ' column is a separate row, so removing a table from one group leaves its rows under the
        ' other types in place.
        Call LMap("WQStatement", "GRReport", "IDWQSTATEMENT")
        Call LMap("WQStatement", "SAFShortcut", "IDWQSTATEMENT")
        Call LMap("WQList", "WQStatementRow", "IDWQLIST")
        Call LMap("WQList", "GRReport", "IDWQLIST")
        Call LMap("WQList", "SAFShortcut", "IDWQLIST")
        ' The vacation and disability records are each referenced only from WDocumentRow.
        ' References that these tables hold themselves are filed under the types they point to,
        ' such as WRPersonDisability under WRDisability and WRPersonVacation under WRPayAccount
        ' and SAFFile.
        Call LMap("WRPersonVacation", "WDocumentRow", "IDWRPERSONVACATION")
        Call LMap("WRPersonDisability", "WDocumentRow", "IDWRPERSONDISABILITY")
        ' WRPerson is referenced here from four tables, each through IDWRPERSON. It also appears
        ' as a referencing table under many later types, such as WRPayHoldback, WRJob,
        ' WREducation, GRBank, ERPosition and every register block.
        Call LMap("WRPerson", "WRScheduleRec", "IDWRPERSON")
        Call LMap("WRPerson", "WRSchedulePerson", "IDWRPERSON")
        Call LMap("WRPerson", "WDocument", "IDWRPERSON")
        Call LMap("WRPerson", "WDocumentRow", "IDWRPERSON")
        ' WRPerson holds three WRPayHoldback columns, listed as IDWRPAYHOLDBACK3, IDWRPAYHOLDBACK2
        ' and IDWRPAYHOLDBACK. The three calls give three rows that differ only in LinkName, and
        ' their order inside the group has no effect on the table.
        Call LMap("WRPayHoldback", "WRPerson", "IDWRPAYHOLDBACK3")
        Call LMap("WRPayHoldback", "WRPerson", "IDWRPAYHOLDBACK2")
        Call LMap("WRPayHoldback", "WRPerson", "IDWRPAYHOLDBACK")
        Call LMap("WRPayHoldback", "WRPersonHoldback", "IDWRPAYHOLDBACK")
        Call LMap("WRPayHoldback", "WDocumentRow", "IDWRPAYHOLDBACK")
        Call LMap("WRPayHoldback", "WRPersonVBalance", "IDWRPAYHOLDBACK")
        ' WRPayAccount is referenced from five tables through IDWRPAYACCOUNT. WRDisability adds
        ' three more columns with other names, IDSICKFUNDREWPA, IDREWARDEDPAYACC and
        ' IDUNREWARDEDPAYACC, all filed under WRPayAccount, so this group has eight rows.
        Call LMap("WRPayAccount", "WRShift", "IDWRPAYACCOUNT")
        Call LMap("WRPayAccount", "WRPersonAccount", "IDWRPAYACCOUNT")
        Call LMap("WRPayAccount", "WRDisability", "IDSICKFUNDREWPA")
        Call LMap("WRPayAccount", "WRDisability", "IDREWARDEDPAYACC")
        Call LMap("WRPayAccount", "WRDisability", "IDUNREWARDEDPAYACC")
        Call LMap("WRPayAccount", "WDocumentRow", "IDWRPAYACCOUNT")
        Call LMap("WRPayAccount", "WRPersonVacation", "IDWRPAYACCOUNT")
        ' Each row names one type, one table and one column, and no row links two references
        ' together. WROECD and WRPayAccount are therefore listed independently, even though
        ' WRPayAccount itself holds IDWROECD.
        Call LMap("WROECD", "WDocumentRow", "IDWROECD")
        ' WRTSDL7_200_15 and WRTSDL7_100_15 are table names used as they stand. Digits and
        ' underscores pass through Replace unchanged in LMap, because only the single quote is
        ' doubled.
        Call LMap("WROECD", "WRTSDL7_200_15", "IDWROECD")
        Call LMap("WROECD", "WRTSDL7_100_15", "IDWROECD")
        Call LMap("WROECD", "WRPersonAccount", "IDWROECD")
        Call LMap("WROECD", "WRPayAccount", "IDWROECD")
        ' WRJob is referenced from ERPosition, WRPersonWork and WRPerson. The pair WRPersonWork
        ' and WRPerson recurs under ERPosition, EREmploymentAct, EREmplFreeze and ERDivision
        ' further down, each through a column named after the type.
        Call LMap("WRJob", "ERPosition", "IDWRJOB")
        Call LMap("WRJob", "WRPersonWork", "IDWRJOB")
        Call LMap("WRJob", "WRPerson", "IDWRJOB")
        ' WRIncome is referenced from five tables, including WRPayHoldback and WRPayAccount, which
        ' are themselves referenced types earlier in the list. Because each type's rows are
        ' written independently, a table can be both the subject of one group and a referencing
        ' table in another.
        Call LMap("WRIncome", "WRTSDL3_2_15", "IDWRINCOME")
        Call LMap("WRIncome", "WDocumentRow", "IDWRINCOME")
        Call LMap("WRIncome", "WRPersonAccount", "IDWRINCOME")
        Call LMap("WRIncome", "WRPayHoldback", "IDWRINCOME")
        Call LMap("WRIncome", "WRPayAccount", "IDWRINCOME")
        ' WRFormula is referenced from WDocumentRow through IDWRFORMULA. Four other tables
        ' reference it through three columns each: IDDAYFORMULA, IDHOURFORMULA and IDWRFORMULA.
        ' That gives 1 + 4 × 3 = 13 rows. The column order changes from table to table, which
        ' changes no row.
        Call LMap("WRFormula", "WDocumentRow", "IDWRFORMULA")
        Call LMap("WRFormula", "WRPersonHoldback", "IDDAYFORMULA")
        Call LMap("WRFormula", "WRPersonHoldback", "IDHOURFORMULA")
        Call LMap("WRFormula", "WRPersonHoldback", "IDWRFORMULA")
        Call LMap("WRFormula", "WRPersonAccount", "IDDAYFORMULA")
        Call LMap("WRFormula", "WRPersonAccount", "IDHOURFORMULA")
        Call LMap("WRFormula", "WRPersonAccount", "IDWRFORMULA")
        Call LMap("WRFormula", "WRPayHoldback", "IDDAYFORMULA")
        Call LMap("WRFormula", "WRPayHoldback", "IDWRFORMULA")
        Call LMap("WRFormula", "WRPayHoldback", "IDHOURFORMULA")
        Call LMap("WRFormula", "WRPayAccount", "IDHOURFORMULA")
        Call LMap("WRFormula", "WRPayAccount", "IDDAYFORMULA")
        Call LMap("WRFormula", "WRPayAccount", "IDWRFORMULA")
        Call LMap("WRDisability", "WRPersonDisability", "IDWRDISABILITY")
        ' SAFUser is referenced from nine tables. In SAFUGroup the column is IDGROUPMEMBER rather
        ' than IDSAFUSER, so that row can be found by its SAFType but not by matching the column
        ' name to the type.
        Call LMap("SAFUser", "WRScheduleDoc", "IDSAFUSER")
        Call LMap("SAFUser", "SAFUGroup", "IDGROUPMEMBER")
        Call LMap("SAFUser", "SAFLocks", "IDSAFUSER")
        Call LMap("SAFUser", "SAFLog", "IDSAFUSER")
        Call LMap("SAFUser", "SAFActionLog", "IDSAFUSER")
        Call LMap("SAFUser", "GDContract", "IDSAFUSER")
        Call LMap("SAFUser", "DOPosition", "IDSAFUSER")
        Call LMap("SAFUser", "MOFillOrder", "IDSAFUSER")
        Call LMap("SAFUser", "GDocument", "IDSAFUSER")
        ' SAFScript has a single row, from GRReport. A type that appears in no call has no row in
        ' SAFCheckDelete after a rebuild, because the delete in UpdateCheckDeleteList runs first.
        Call LMap("SAFScript", "GRReport", "IDSAFSCRIPT")
        ' Every BRAccInf column is filed under SAFOptionList here. This includes columns whose
        ' names match other types, such as IDGBREGISTER1 or IDD_DRSTORE. These BRAccInf rows are
        ' not repeated under GBRegister, GARegister or DRStore.
        Call LMap("SAFOptionList", "BRAccInf", "IDGRARTICLE")
        Call LMap("SAFOptionList", "BRAccInf", "IDGRTAX")
        Call LMap("SAFOptionList", "BRAccInf", "IDWORKER")
        ' IDD_ and IDC_ columns come in pairs in BRAccInf, for accounts, companies, projects,
        ' departments, stores and the five GARegister slots. Each member of a pair is its own row,
        ' so dropping one call leaves the pair half listed.
        Call LMap("SAFOptionList", "BRAccInf", "IDD_ACCOUNT")
        Call LMap("SAFOptionList", "BRAccInf", "IDC_ACCOUNT")
        Call LMap("SAFOptionList", "BRAccInf", "IDD_GRCOMPANY")
        Call LMap("SAFOptionList", "BRAccInf", "IDC_GRCOMPANY")
        Call LMap("SAFOptionList", "BRAccInf", "IDD_GRPROJECT")
        Call LMap("SAFOptionList", "BRAccInf", "IDC_GRPROJECT")
        Call LMap("SAFOptionList", "BRAccInf", "IDD_GRDEPARTMENT")
        Call LMap("SAFOptionList", "BRAccInf", "IDC_GRDEPARTMENT")
        Call LMap("SAFOptionList", "BRAccInf", "IDC_DRSTORE")
        Call LMap("SAFOptionList", "BRAccInf", "IDD_DRSTORE")
        ' The five IDGBREGISTER columns of BRAccInf are single columns with no IDD_ or IDC_
        ' prefix, while the GAREGISTER columns that follow come in pairs. BRAccInf therefore adds
        ' 5 rows for the GB slots and 10 rows for the GA slots.
        Call LMap("SAFOptionList", "BRAccInf", "IDGBREGISTER5")
        Call LMap("SAFOptionList", "BRAccInf", "IDGBREGISTER4")
        Call LMap("SAFOptionList", "BRAccInf", "IDGBREGISTER3")
        Call LMap("SAFOptionList", "BRAccInf", "IDGBREGISTER2")
        Call LMap("SAFOptionList", "BRAccInf", "IDGBREGISTER1")
        Call LMap("SAFOptionList", "BRAccInf", "IDC_GAREGISTER5")
        Call LMap("SAFOptionList", "BRAccInf", "IDD_GAREGISTER5")
        Call LMap("SAFOptionList", "BRAccInf", "IDC_GAREGISTER4")
        Call LMap("SAFOptionList", "BRAccInf", "IDD_GAREGISTER4")
        Call LMap("SAFOptionList", "BRAccInf", "IDC_GAREGISTER3")
        Call LMap("SAFOptionList", "BRAccInf", "IDD_GAREGISTER3")
        Call LMap("SAFOptionList", "BRAccInf", "IDC_GAREGISTER2")
        Call LMap("SAFOptionList", "BRAccInf", "IDD_GAREGISTER2")
        Call LMap("SAFOptionList", "BRAccInf", "IDC_GAREGISTER1")
        Call LMap("SAFOptionList", "BRAccInf", "IDD_GAREGISTER1")
        ' SAFNoteType and SAFForms each have one referencing table. SAFNote is also listed under
        ' SAFFile and EREmployee, which shows that one table can hold columns filed under several
        ' types.
        Call LMap("SAFNoteType", "SAFNote", "IDSAFNOTETYPE")
        Call LMap("SAFForms", "SAFUDefault", "IDSAFFORMS")
        ' SAFFile is referenced through IDSAFFILE from 22 tables, one row each. No table in this
        ' group holds a second SAFFile column, so the group has exactly one row per table.
        Call LMap("SAFFile", "WRPersonAuto", "IDSAFFILE")
        Call LMap("SAFFile", "WRPersonVacation", "IDSAFFILE")
        Call LMap("SAFFile", "WRPersonDisability", "IDSAFFILE")
        Call LMap("SAFFile", "WRPersonEducation", "IDSAFFILE")
        Call LMap("SAFFile", "ERPersonSupplies", "IDSAFFILE")
        Call LMap("SAFFile", "ERPersonTraining", "IDSAFFILE")
        Call LMap("SAFFile", "ERPersonDocument", "IDSAFFILE")
        Call LMap("SAFFile", "ERPersonActivity", "IDSAFFILE")
        Call LMap("SAFFile", "ERPersonLanguage", "IDSAFFILE")
        Call LMap("SAFFile", "ERPersonSanction", "IDSAFFILE")
        Call LMap("SAFFile", "WRPersonDependent", "IDSAFFILE")
        Call LMap("SAFFile", "WRPersonWork", "IDSAFFILE")
        Call LMap("SAFFile", "GRReport", "IDSAFFILE")
        Call LMap("SAFFile", "GDContract", "IDSAFFILE")
        Call LMap("SAFFile", "CRCapitalAssets", "IDSAFFILE")
        Call LMap("SAFFile", "SAFNote", "IDSAFFILE")
        Call LMap("SAFFile", "SAFNoteRow", "IDSAFFILE")
        Call LMap("SAFFile", "WRPerson", "IDSAFFILE")
        Call LMap("SAFFile", "EREmployee", "IDSAFFILE")
        Call LMap("SAFFile", "GRComment", "IDSAFFILE")
        Call LMap("SAFFile", "GRArticle", "IDSAFFILE")
        Call LMap("SAFFile", "GDocument", "IDSAFFILE")
        ' GRFilter is referenced from SAFUDefault and SAFShortcut through the same three columns,
        ' IDSEQUENCE, IDINDATA and IDGRFILTER, giving six rows. Two of the three column names do
        ' not contain the type name, so the rows cannot be derived from column names alone.
        Call LMap("GRFilter", "SAFUDefault", "IDSEQUENCE")
        Call LMap("GRFilter", "SAFUDefault", "IDINDATA")
        Call LMap("GRFilter", "SAFUDefault", "IDGRFILTER")
        Call LMap("GRFilter", "SAFShortcut", "IDINDATA")
        Call LMap("GRFilter", "SAFShortcut", "IDSEQUENCE")
        Call LMap("GRFilter", "SAFShortcut", "IDGRFILTER")
        ' The three DRIntr types from here on each list the same nine tables through one column
        ' named after the type, 27 rows in all. GRCompany and GDDraft swap places in the second
        ' group. That changes only which call triggers a progress message, not which rows exist.
        Call LMap("DRIntrTransport", "PDReceiptD", "IDDRINTRTRANSPORT")
        Call LMap("DRIntrTransport", "SDConsignmD", "IDDRINTRTRANSPORT")
        Call LMap("DRIntrTransport", "SDSupply", "IDDRINTRTRANSPORT")
        Call LMap("DRIntrTransport", "SDOrder", "IDDRINTRTRANSPORT")
        Call LMap("DRIntrTransport", "SDInvoice", "IDDRINTRTRANSPORT")
        Call LMap("DRIntrTransport", "PDOrder", "IDDRINTRTRANSPORT")
        Call LMap("DRIntrTransport", "PDInvoice", "IDDRINTRTRANSPORT")
        Call LMap("DRIntrTransport", "GDDraft", "IDDRINTRTRANSPORT")
        Call LMap("DRIntrTransport", "GRCompany", "IDDRINTRTRANSPORT")
        Call LMap("DRIntrTermDelivery", "PDReceiptD", "IDDRINTRTERMDELIVERY")
        Call LMap("DRIntrTermDelivery", "SDConsignmD", "IDDRINTRTERMDELIVERY")
        Call LMap("DRIntrTermDelivery", "SDSupply", "IDDRINTRTERMDELIVERY")
        Call LMap("DRIntrTermDelivery", "SDOrder", "IDDRINTRTERMDELIVERY")
        Call LMap("DRIntrTermDelivery", "SDInvoice", "IDDRINTRTERMDELIVERY")
        Call LMap("DRIntrTermDelivery", "PDOrder", "IDDRINTRTERMDELIVERY")
        Call LMap("DRIntrTermDelivery", "PDInvoice", "IDDRINTRTERMDELIVERY")
        Call LMap("DRIntrTermDelivery", "GRCompany", "IDDRINTRTERMDELIVERY")
        Call LMap("DRIntrTermDelivery", "GDDraft", "IDDRINTRTERMDELIVERY")
        Call LMap("DRIntrCustomsProc", "PDReceiptD", "IDDRINTRCUSTOMSPROC")
        Call LMap("DRIntrCustomsProc", "SDConsignmD", "IDDRINTRCUSTOMSPROC")
        Call LMap("DRIntrCustomsProc", "SDSupply", "IDDRINTRCUSTOMSPROC")
        Call LMap("DRIntrCustomsProc", "SDOrder", "IDDRINTRCUSTOMSPROC")
        Call LMap("DRIntrCustomsProc", "SDInvoice", "IDDRINTRCUSTOMSPROC")
        Call LMap("DRIntrCustomsProc", "PDOrder", "IDDRINTRCUSTOMSPROC")
        Call LMap("DRIntrCustomsProc", "PDInvoice", "IDDRINTRCUSTOMSPROC")
        Call LMap("DRIntrCustomsProc", "GDDraft", "IDDRINTRCUSTOMSPROC")
        Call LMap("DRIntrCustomsProc", "GRCompany", "IDDRINTRCUSTOMSPROC")
        ' DRIntrCNCode is referenced here only from GRArticle. DRIntrCNCode also appears later as
        ' a referencing table under GRUnit, so it takes both roles in the list.
        Call LMap("DRIntrCNCode", "GRArticle", "IDDRINTRCNCODE")
        ' DDStoreDRow is referenced here from two MO tables. It appears as a referencing table in
        ' the register blocks and in the EREmployee, GRCurrency, GRUnit, GRTax, GRPriceList and
        ' BRAccount groups.
        Call LMap("DDStoreDRow", "MOMaterial", "IDDDSTOREDROW")
        Call LMap("DDStoreDRow", "MOCompletion", "IDDDSTOREDROW")
        ' GRObjectCatRow, GRObjectCat, GRDeviceType, GRContractFormula and GDContractDevice are
        ' each referenced from contract tables. GDContractRow appears under several of these
        ' types, each time through a different column.
        Call LMap("GRObjectCatRow", "GDContractRow", "IDGROBJECTCATROW")
        Call LMap("GRObjectCat", "GRObjectCatRecord", "IDGROBJECTCAT")
        Call LMap("GRObjectCat", "GDContract", "IDGROBJECTCAT")
        Call LMap("GRDeviceType", "GDContractRow", "IDGRDEVICETYPE")
        Call LMap("GRDeviceType", "GDContractDevice", "IDGRDEVICETYPE")
        ' GRContractFormula is referenced from GDContractRow and GRObjectCatRow through two
        ' columns each, IDQUANTITYFORMULA and IDAMOUNTFORMULA. That gives four rows, and no column
        ' name contains the type name.
        Call LMap("GRContractFormula", "GDContractRow", "IDQUANTITYFORMULA")
        Call LMap("GRContractFormula", "GDContractRow", "IDAMOUNTFORMULA")
        Call LMap("GRContractFormula", "GRObjectCatRow", "IDQUANTITYFORMULA")
        Call LMap("GRContractFormula", "GRObjectCatRow", "IDAMOUNTFORMULA")
        Call LMap("GDContractDevice", "GDContractRow", "IDGDCONTRACTDEVICE")
        ' GDContract is referenced from GDContractRecord and GDocument through IDGDCONTRACT.
        ' GDContract itself holds many columns filed under later types, such as GRCompany, GRTax
        ' and BRAccount.
        Call LMap("GDContract", "GDContractRecord", "IDGDCONTRACT")
        Call LMap("GDContract", "GDocument", "IDGDCONTRACT")
        ' These rows link the SD tables to each other and to the MO and VD tables. Each link is
        ' filed under the table the column points to, so SDOrderRow appears here as a referenced
        ' type and later as a referencing table in many groups.
        Call LMap("SRStatus", "SDSupply", "IDSRSTATUS")
        Call LMap("SDSupplyRow", "SDOrderRow", "IDSDSUPPLYROW")
        Call LMap("SDSupply", "SDOrder", "IDSDSUPPLY")
        Call LMap("SDOrderRow", "MOFillOrder", "IDSDORDERROW")
        Call LMap("SDOrderRow", "MOOrder", "IDSDORDERROW")
        Call LMap("SDOrder", "MOOperation", "IDSDORDER")
        Call LMap("SDOrder", "MOOrder", "IDSDORDER")
        Call LMap("SDInvoiceRow", "VDVoucherRow", "IDSDINVOICEROW")
        ' Column names do not always name the type they point to. IDSOURCEDOC in
        ' SDInvoiceRowPenalty points to SDInvoice, while IDSOURCEDOC in BDBookingO and
        ' VDVoucherRow is filed under GDocument. The referenced type for a new row has to come
        ' from what the column holds, not from its name.
        Call LMap("SDInvoice", "SDInvoiceRowPenalty", "IDSOURCEDOC")
        ' IDFACTINVOICE in VDVoucherRow is filed under SDInvoice. VDVoucherRow also holds
        ' IDSDINVOICEROW, filed under SDInvoiceRow, so one table points to both SDInvoice and
        ' SDInvoiceRow through two differently named columns.
        Call LMap("SDInvoice", "VDVoucherRow", "IDFACTINVOICE")
        ' The five GBRegister blocks list the same 29 tables and columns, with only the digit
        ' changed. The five GARegister blocks do the same with 33 rows each. A table that gains a
        ' register column needs a row in each of the five blocks of that kind.
        Call LMap("GBRegister5", "WRShiftRow", "IDGBREGISTER5")
        Call LMap("GBRegister5", "WRScheduleRecRow", "IDGBREGISTER5")
        Call LMap("GBRegister5", "WRScheduleDoc", "IDGBREGISTER5")
        Call LMap("GBRegister5", "WDocumentRow", "IDGBREGISTER5")
        Call LMap("GBRegister5", "WRPersonHoldback", "IDGBREGISTER5")
        Call LMap("GBRegister5", "WRPersonAccount", "IDGBREGISTER5")
        Call LMap("GBRegister5", "WRPerson", "IDGBREGISTER5")
        Call LMap("GBRegister5", "WRPayHoldback", "IDGBREGISTER5")
        Call LMap("GBRegister5", "WRPayAccount", "IDGBREGISTER5")
        Call LMap("GBRegister5", "DDStoreDRow", "IDGBREGISTER5")
        Call LMap("GBRegister5", "GDContractRow", "IDGBREGISTER5")
        Call LMap("GBRegister5", "GDContract", "IDGBREGISTER5")
        Call LMap("GBRegister5", "SDSupplyRow", "IDGBREGISTER5")
        Call LMap("GBRegister5", "SDOrderRow", "IDGBREGISTER5")
        Call LMap("GBRegister5", "SDInvoiceRow", "IDGBREGISTER5")
        Call LMap("GBRegister5", "PDOrderRow", "IDGBREGISTER5")
        Call LMap("GBRegister5", "PDInvoiceRow", "IDGBREGISTER5")
        Call LMap("GBRegister5", "VDVoucherAddEntry", "IDGBREGISTER5")
        Call LMap("GBRegister5", "VDVoucherRow", "IDGBREGISTER5")
        Call LMap("GBRegister5", "BQClosingRelationRow", "IDGBREGISTER5")
        Call LMap("GBRegister5", "BDBookingORow", "IDGBREGISTER5")
        Call LMap("GBRegister5", "BBookingRow", "IDGBREGISTER5")
        Call LMap("GBRegister5", "GDocument", "IDGBREGISTER5")
        Call LMap("GBRegister5", "GUDocumentRow", "IDGBREGISTER5")
        Call LMap("GBRegister5", "GDDraftRow", "IDGBREGISTER5")
        Call LMap("GBRegister5", "GRArtCompletion", "IDGBREGISTER5")
        Call LMap("GBRegister5", "GRArtCompletionRow", "IDGBREGISTER5")
        ' CADocRow holds a sender column and a receiver column for each register, so it
        ' contributes two rows per block. The other 27 tables in the block contribute one row
        ' each, which gives the 29 rows per GB block.
        Call LMap("GBRegister5", "CADocRow", "IDSENDERGBREGISTER5")
        Call LMap("GBRegister5", "CADocRow", "IDRECEIVERGBREGISTER5")
        ' The GBRegister4 block repeats the GBRegister5 table list in the same order, with the
        ' digit 4 in every column name, including IDSENDERGBREGISTER4 and IDRECEIVERGBREGISTER4.
        Call LMap("GBRegister4", "WRShiftRow", "IDGBREGISTER4")
        Call LMap("GBRegister4", "WRScheduleRecRow", "IDGBREGISTER4")
        Call LMap("GBRegister4", "WRScheduleDoc", "IDGBREGISTER4")
        Call LMap("GBRegister4", "WDocumentRow", "IDGBREGISTER4")
        Call LMap("GBRegister4", "WRPersonHoldback", "IDGBREGISTER4")
        Call LMap("GBRegister4", "WRPersonAccount", "IDGBREGISTER4")
        Call LMap("GBRegister4", "WRPerson", "IDGBREGISTER4")
        Call LMap("GBRegister4", "WRPayHoldback", "IDGBREGISTER4")
        Call LMap("GBRegister4", "WRPayAccount", "IDGBREGISTER4")
        Call LMap("GBRegister4", "DDStoreDRow", "IDGBREGISTER4")
        Call LMap("GBRegister4", "GDContractRow", "IDGBREGISTER4")
        Call LMap("GBRegister4", "GDContract", "IDGBREGISTER4")
        Call LMap("GBRegister4", "SDSupplyRow", "IDGBREGISTER4")
        Call LMap("GBRegister4", "SDOrderRow", "IDGBREGISTER4")
        Call LMap("GBRegister4", "SDInvoiceRow", "IDGBREGISTER4")
        Call LMap("GBRegister4", "PDOrderRow", "IDGBREGISTER4")
        Call LMap("GBRegister4", "PDInvoiceRow", "IDGBREGISTER4")
        Call LMap("GBRegister4", "VDVoucherAddEntry", "IDGBREGISTER4")
        Call LMap("GBRegister4", "VDVoucherRow", "IDGBREGISTER4")
        Call LMap("GBRegister4", "BQClosingRelationRow", "IDGBREGISTER4")
        Call LMap("GBRegister4", "BDBookingORow", "IDGBREGISTER4")
        Call LMap("GBRegister4", "BBookingRow", "IDGBREGISTER4")
        Call LMap("GBRegister4", "GDocument", "IDGBREGISTER4")
        Call LMap("GBRegister4", "GUDocumentRow", "IDGBREGISTER4")
        Call LMap("GBRegister4", "GDDraftRow", "IDGBREGISTER4")
        Call LMap("GBRegister4", "GRArtCompletion", "IDGBREGISTER4")
        Call LMap("GBRegister4", "GRArtCompletionRow", "IDGBREGISTER4")
        Call LMap("GBRegister4", "CADocRow", "IDSENDERGBREGISTER4")
        Call LMap("GBRegister4", "CADocRow", "IDRECEIVERGBREGISTER4")
        ' GBRegister3 block. The blocks differ only in the digit, so an edit made to one block and
        ' missed in another leaves that register slot without a row while the other four slots
        ' still have it.
        Call LMap("GBRegister3", "WRShiftRow", "IDGBREGISTER3")
        Call LMap("GBRegister3", "WRScheduleRecRow", "IDGBREGISTER3")
        Call LMap("GBRegister3", "WRScheduleDoc", "IDGBREGISTER3")
        Call LMap("GBRegister3", "WDocumentRow", "IDGBREGISTER3")
        Call LMap("GBRegister3", "WRPersonHoldback", "IDGBREGISTER3")
        Call LMap("GBRegister3", "WRPersonAccount", "IDGBREGISTER3")
        Call LMap("GBRegister3", "WRPerson", "IDGBREGISTER3")
        Call LMap("GBRegister3", "WRPayHoldback", "IDGBREGISTER3")
        Call LMap("GBRegister3", "WRPayAccount", "IDGBREGISTER3")
        Call LMap("GBRegister3", "DDStoreDRow", "IDGBREGISTER3")
        Call LMap("GBRegister3", "GDContractRow", "IDGBREGISTER3")
        Call LMap("GBRegister3", "GDContract", "IDGBREGISTER3")
        Call LMap("GBRegister3", "SDSupplyRow", "IDGBREGISTER3")
        Call LMap("GBRegister3", "SDOrderRow", "IDGBREGISTER3")
        Call LMap("GBRegister3", "SDInvoiceRow", "IDGBREGISTER3")
        Call LMap("GBRegister3", "PDOrderRow", "IDGBREGISTER3")
        Call LMap("GBRegister3", "PDInvoiceRow", "IDGBREGISTER3")
        Call LMap("GBRegister3", "VDVoucherAddEntry", "IDGBREGISTER3")
        Call LMap("GBRegister3", "VDVoucherRow", "IDGBREGISTER3")
        Call LMap("GBRegister3", "BQClosingRelationRow", "IDGBREGISTER3")
        Call LMap("GBRegister3", "BDBookingORow", "IDGBREGISTER3")
        Call LMap("GBRegister3", "BBookingRow", "IDGBREGISTER3")
        Call LMap("GBRegister3", "GDocument", "IDGBREGISTER3")
        Call LMap("GBRegister3", "GUDocumentRow", "IDGBREGISTER3")
        Call LMap("GBRegister3", "GDDraftRow", "IDGBREGISTER3")
        Call LMap("GBRegister3", "GRArtCompletion", "IDGBREGISTER3")
        Call LMap("GBRegister3", "GRArtCompletionRow", "IDGBREGISTER3")
        Call LMap("GBRegister3", "CADocRow", "IDSENDERGBREGISTER3")
        Call LMap("GBRegister3", "CADocRow", "IDRECEIVERGBREGISTER3")
        ' GBRegister2 block, with the same 29 tables and columns and the digit 2. As in every
        ' block, the SAFType value and the digit in LinkName must match, or the row files the
        ' column under the wrong register.
        Call LMap("GBRegister2", "WRShiftRow", "IDGBREGISTER2")
        Call LMap("GBRegister2", "WRScheduleRecRow", "IDGBREGISTER2")
        Call LMap("GBRegister2", "WRScheduleDoc", "IDGBREGISTER2")
        Call LMap("GBRegister2", "WDocumentRow", "IDGBREGISTER2")
        Call LMap("GBRegister2", "WRPersonHoldback", "IDGBREGISTER2")
        Call LMap("GBRegister2", "WRPersonAccount", "IDGBREGISTER2")
        Call LMap("GBRegister2", "WRPerson", "IDGBREGISTER2")
        Call LMap("GBRegister2", "WRPayHoldback", "IDGBREGISTER2")
        Call LMap("GBRegister2", "WRPayAccount", "IDGBREGISTER2")
        Call LMap("GBRegister2", "DDStoreDRow", "IDGBREGISTER2")
        Call LMap("GBRegister2", "GDContractRow", "IDGBREGISTER2")
        Call LMap("GBRegister2", "GDContract", "IDGBREGISTER2")
        Call LMap("GBRegister2", "SDSupplyRow", "IDGBREGISTER2")
        Call LMap("GBRegister2", "SDOrderRow", "IDGBREGISTER2")
        Call LMap("GBRegister2", "SDInvoiceRow", "IDGBREGISTER2")
        Call LMap("GBRegister2", "PDOrderRow", "IDGBREGISTER2")
        Call LMap("GBRegister2", "PDInvoiceRow", "IDGBREGISTER2")
        Call LMap("GBRegister2", "VDVoucherAddEntry", "IDGBREGISTER2")
        Call LMap("GBRegister2", "VDVoucherRow", "IDGBREGISTER2")
        Call LMap("GBRegister2", "BQClosingRelationRow", "IDGBREGISTER2")
        Call LMap("GBRegister2", "BDBookingORow", "IDGBREGISTER2")
        Call LMap("GBRegister2", "BBookingRow", "IDGBREGISTER2")
        Call LMap("GBRegister2", "GDocument", "IDGBREGISTER2")
        Call LMap("GBRegister2", "GUDocumentRow", "IDGBREGISTER2")
        Call LMap("GBRegister2", "GDDraftRow", "IDGBREGISTER2")
        Call LMap("GBRegister2", "GRArtCompletion", "IDGBREGISTER2")
        Call LMap("GBRegister2", "GRArtCompletionRow", "IDGBREGISTER2")
        Call LMap("GBRegister2", "CADocRow", "IDSENDERGBREGISTER2")
        Call LMap("GBRegister2", "CADocRow", "IDRECEIVERGBREGISTER2")
        ' GBRegister1 is the last GB block. The BRAccInf columns IDGBREGISTER1 to IDGBREGISTER5
        ' are filed under SAFOptionList, which is why BRAccInf appears in none of the five blocks.
        Call LMap("GBRegister1", "WRShiftRow", "IDGBREGISTER1")
        Call LMap("GBRegister1", "WRScheduleRecRow", "IDGBREGISTER1")
        Call LMap("GBRegister1", "WRScheduleDoc", "IDGBREGISTER1")
        Call LMap("GBRegister1", "WDocumentRow", "IDGBREGISTER1")
        Call LMap("GBRegister1", "WRPersonHoldback", "IDGBREGISTER1")
        Call LMap("GBRegister1", "WRPersonAccount", "IDGBREGISTER1")
        Call LMap("GBRegister1", "WRPerson", "IDGBREGISTER1")
        Call LMap("GBRegister1", "WRPayHoldback", "IDGBREGISTER1")
        Call LMap("GBRegister1", "WRPayAccount", "IDGBREGISTER1")
        Call LMap("GBRegister1", "DDStoreDRow", "IDGBREGISTER1")
        Call LMap("GBRegister1", "GDContractRow", "IDGBREGISTER1")
        Call LMap("GBRegister1", "GDContract", "IDGBREGISTER1")
        Call LMap("GBRegister1", "SDSupplyRow", "IDGBREGISTER1")
        Call LMap("GBRegister1", "SDOrderRow", "IDGBREGISTER1")
        Call LMap("GBRegister1", "SDInvoiceRow", "IDGBREGISTER1")
        Call LMap("GBRegister1", "PDOrderRow", "IDGBREGISTER1")
        Call LMap("GBRegister1", "PDInvoiceRow", "IDGBREGISTER1")
        Call LMap("GBRegister1", "VDVoucherAddEntry", "IDGBREGISTER1")
        Call LMap("GBRegister1", "VDVoucherRow", "IDGBREGISTER1")
        Call LMap("GBRegister1", "BQClosingRelationRow", "IDGBREGISTER1")
        Call LMap("GBRegister1", "BDBookingORow", "IDGBREGISTER1")
        Call LMap("GBRegister1", "BBookingRow", "IDGBREGISTER1")
        Call LMap("GBRegister1", "GDocument", "IDGBREGISTER1")
        Call LMap("GBRegister1", "GUDocumentRow", "IDGBREGISTER1")
        Call LMap("GBRegister1", "GDDraftRow", "IDGBREGISTER1")
        Call LMap("GBRegister1", "GRArtCompletion", "IDGBREGISTER1")
        Call LMap("GBRegister1", "GRArtCompletionRow", "IDGBREGISTER1")
        Call LMap("GBRegister1", "CADocRow", "IDSENDERGBREGISTER1")
        Call LMap("GBRegister1", "CADocRow", "IDRECEIVERGBREGISTER1")
        ' The GARegister blocks differ from the GBRegister ones in two ways. They also list
        ' BQClosingRelation. VDVoucherAddEntry, BDBookingORow and BBookingRow refer to them
        ' through separate IDC_ and IDD_ columns, not one IDGAREGISTERn column, so each of those
        ' tables needs two rows per register.
        Call LMap("GARegister5", "WRShiftRow", "IDGAREGISTER5")
        Call LMap("GARegister5", "WRScheduleRecRow", "IDGAREGISTER5")
        Call LMap("GARegister5", "WRScheduleDoc", "IDGAREGISTER5")
        Call LMap("GARegister5", "WDocumentRow", "IDGAREGISTER5")
        Call LMap("GARegister5", "WRPersonHoldback", "IDGAREGISTER5")
        Call LMap("GARegister5", "WRPersonAccount", "IDGAREGISTER5")
        Call LMap("GARegister5", "WRPerson", "IDGAREGISTER5")
        Call LMap("GARegister5", "WRPayHoldback", "IDGAREGISTER5")
        Call LMap("GARegister5", "WRPayAccount", "IDGAREGISTER5")
        Call LMap("GARegister5", "DDStoreDRow", "IDGAREGISTER5")
        Call LMap("GARegister5", "GDContractRow", "IDGAREGISTER5")
        Call LMap("GARegister5", "GDContract", "IDGAREGISTER5")
        Call LMap("GARegister5", "SDSupplyRow", "IDGAREGISTER5")
        Call LMap("GARegister5", "SDOrderRow", "IDGAREGISTER5")
        Call LMap("GARegister5", "SDInvoiceRow", "IDGAREGISTER5")
        Call LMap("GARegister5", "PDOrderRow", "IDGAREGISTER5")
        Call LMap("GARegister5", "PDInvoiceRow", "IDGAREGISTER5")
        Call LMap("GARegister5", "VDVoucherRow", "IDGAREGISTER5")
        Call LMap("GARegister5", "VDVoucherAddEntry", "IDC_GAREGISTER5")
        Call LMap("GARegister5", "VDVoucherAddEntry", "IDD_GAREGISTER5")
        Call LMap("GARegister5", "BQClosingRelationRow", "IDGAREGISTER5")
        ' BQClosingRelation appears in the GA blocks but in none of the GB blocks, while
        ' BQClosingRelationRow appears in both kinds. Together with the paired IDC_ and IDD_
        ' columns, this makes each GA block four rows longer than a GB block.
        Call LMap("GARegister5", "BQClosingRelation", "IDGAREGISTER5")
        Call LMap("GARegister5", "BDBookingORow", "IDC_GAREGISTER5")
        Call LMap("GARegister5", "BDBookingORow", "IDD_GAREGISTER5")
        Call LMap("GARegister5", "BBookingRow", "IDC_GAREGISTER5")
        Call LMap("GARegister5", "BBookingRow", "IDD_GAREGISTER5")
        Call LMap("GARegister5", "GDocument", "IDGAREGISTER5")
        Call LMap("GARegister5", "GUDocumentRow", "IDGAREGISTER5")
        Call LMap("GARegister5", "GDDraftRow", "IDGAREGISTER5")
        ' In the GA blocks, GRArtCompletionRow is listed before GRArtCompletion, the reverse of
        ' the GB blocks. The rows written are the same either way.
        Call LMap("GARegister5", "GRArtCompletionRow", "IDGAREGISTER5")
        Call LMap("GARegister5", "GRArtCompletion", "IDGAREGISTER5")
        Call LMap("GARegister5", "CADocRow", "IDSENDERGAREGISTER5")
        Call LMap("GARegister5", "CADocRow", "IDRECEIVERGAREGISTER5")
        ' GARegister4 block. Each GA block has 25 tables with one column plus VDVoucherAddEntry,
        ' BDBookingORow, BBookingRow and CADocRow with two columns each: 25 + 4 × 2 = 33 rows.
        Call LMap("GARegister4", "WRShiftRow", "IDGAREGISTER4")
        Call LMap("GARegister4", "WRScheduleRecRow", "IDGAREGISTER4")
        Call LMap("GARegister4", "WRScheduleDoc", "IDGAREGISTER4")
        Call LMap("GARegister4", "WDocumentRow", "IDGAREGISTER4")
        Call LMap("GARegister4", "WRPersonHoldback", "IDGAREGISTER4")
        Call LMap("GARegister4", "WRPersonAccount", "IDGAREGISTER4")
        Call LMap("GARegister4", "WRPerson", "IDGAREGISTER4")
        Call LMap("GARegister4", "WRPayHoldback", "IDGAREGISTER4")
        Call LMap("GARegister4", "WRPayAccount", "IDGAREGISTER4")
        Call LMap("GARegister4", "DDStoreDRow", "IDGAREGISTER4")
        Call LMap("GARegister4", "GDContractRow", "IDGAREGISTER4")
        Call LMap("GARegister4", "GDContract", "IDGAREGISTER4")
        Call LMap("GARegister4", "SDSupplyRow", "IDGAREGISTER4")
        Call LMap("GARegister4", "SDOrderRow", "IDGAREGISTER4")
        Call LMap("GARegister4", "SDInvoiceRow", "IDGAREGISTER4")
        Call LMap("GARegister4", "PDOrderRow", "IDGAREGISTER4")
        Call LMap("GARegister4", "PDInvoiceRow", "IDGAREGISTER4")
        Call LMap("GARegister4", "VDVoucherRow", "IDGAREGISTER4")
        Call LMap("GARegister4", "VDVoucherAddEntry", "IDC_GAREGISTER4")
        Call LMap("GARegister4", "VDVoucherAddEntry", "IDD_GAREGISTER4")
        Call LMap("GARegister4", "BQClosingRelationRow", "IDGAREGISTER4")
        Call LMap("GARegister4", "BQClosingRelation", "IDGAREGISTER4")
        Call LMap("GARegister4", "BDBookingORow", "IDC_GAREGISTER4")
        Call LMap("GARegister4", "BDBookingORow", "IDD_GAREGISTER4")
        Call LMap("GARegister4", "BBookingRow", "IDC_GAREGISTER4")
        Call LMap("GARegister4", "BBookingRow", "IDD_GAREGISTER4")
        Call LMap("GARegister4", "GDocument", "IDGAREGISTER4")
        Call LMap("GARegister4", "GUDocumentRow", "IDGAREGISTER4")
        Call LMap("GARegister4", "GDDraftRow", "IDGAREGISTER4")
        Call LMap("GARegister4", "GRArtCompletionRow", "IDGAREGISTER4")
        Call LMap("GARegister4", "GRArtCompletion", "IDGAREGISTER4")
        Call LMap("GARegister4", "CADocRow", "IDSENDERGAREGISTER4")
        Call LMap("GARegister4", "CADocRow", "IDRECEIVERGAREGISTER4")
        ' GARegister3 block, with the same 33 rows and the digit 3. IDC_ and IDD_ columns keep the
        ' digit at the end, as in IDC_GAREGISTER3, while CADocRow puts it after SENDER or
        ' RECEIVER.
        Call LMap("GARegister3", "WRShiftRow", "IDGAREGISTER3")
        Call LMap("GARegister3", "WRScheduleRecRow", "IDGAREGISTER3")
        Call LMap("GARegister3", "WRScheduleDoc", "IDGAREGISTER3")
        Call LMap("GARegister3", "WDocumentRow", "IDGAREGISTER3")
        Call LMap("GARegister3", "WRPersonHoldback", "IDGAREGISTER3")
        Call LMap("GARegister3", "WRPersonAccount", "IDGAREGISTER3")
        Call LMap("GARegister3", "WRPerson", "IDGAREGISTER3")
        Call LMap("GARegister3", "WRPayHoldback", "IDGAREGISTER3")
        Call LMap("GARegister3", "WRPayAccount", "IDGAREGISTER3")
        Call LMap("GARegister3", "DDStoreDRow", "IDGAREGISTER3")
        Call LMap("GARegister3", "GDContractRow", "IDGAREGISTER3")
        Call LMap("GARegister3", "GDContract", "IDGAREGISTER3")
        Call LMap("GARegister3", "SDSupplyRow", "IDGAREGISTER3")
        Call LMap("GARegister3", "SDOrderRow", "IDGAREGISTER3")
        Call LMap("GARegister3", "SDInvoiceRow", "IDGAREGISTER3")
        Call LMap("GARegister3", "PDOrderRow", "IDGAREGISTER3")
        Call LMap("GARegister3", "PDInvoiceRow", "IDGAREGISTER3")
        Call LMap("GARegister3", "VDVoucherRow", "IDGAREGISTER3")
        Call LMap("GARegister3", "VDVoucherAddEntry", "IDC_GAREGISTER3")
        Call LMap("GARegister3", "VDVoucherAddEntry", "IDD_GAREGISTER3")
        Call LMap("GARegister3", "BQClosingRelationRow", "IDGAREGISTER3")
        Call LMap("GARegister3", "BQClosingRelation", "IDGAREGISTER3")
        Call LMap("GARegister3", "BDBookingORow", "IDC_GAREGISTER3")
        Call LMap("GARegister3", "BDBookingORow", "IDD_GAREGISTER3")
        Call LMap("GARegister3", "BBookingRow", "IDC_GAREGISTER3")
        Call LMap("GARegister3", "BBookingRow", "IDD_GAREGISTER3")
        Call LMap("GARegister3", "GDocument", "IDGAREGISTER3")
        Call LMap("GARegister3", "GUDocumentRow", "IDGAREGISTER3")
        Call LMap("GARegister3", "GDDraftRow", "IDGAREGISTER3")
        Call LMap("GARegister3", "GRArtCompletionRow", "IDGAREGISTER3")
        Call LMap("GARegister3", "GRArtCompletion", "IDGAREGISTER3")
        Call LMap("GARegister3", "CADocRow", "IDSENDERGAREGISTER3")
        Call LMap("GARegister3", "CADocRow", "IDRECEIVERGAREGISTER3")
        Call LMap("GARegister2", "WRShiftRow", "IDGAREGISTER2")
        Call LMap("GARegister2", "WRScheduleRecRow", "IDGAREGISTER2")
        Call LMap("GARegister2", "WRScheduleDoc", "IDGAREGISTER2")
        Call LMap("GARegister2", "WDocumentRow", "IDGAREGISTER2")
        Call LMap("GARegister2", "WRPersonHoldback", "IDGAREGISTER2")
        Call LMap("GARegister2", "WRPersonAccount", "IDGAREGISTER2")
        Call LMap("GARegister2", "WRPerson", "IDGAREGISTER2")
        Call LMap("GARegister2", "WRPayHoldback", "IDGAREGISTER2")
        Call LMap("GARegister2", "WRPayAccount", "IDGAREGISTER2")
        Call LMap("GARegister2", "DDStoreDRow", "IDGAREGISTER2")
        Call LMap("GARegister2", "GDContractRow", "IDGAREGISTER2")
        Call LMap("GARegister2", "GDContract", "IDGAREGISTER2")
        Call LMap("GARegister2", "SDSupplyRow", "IDGAREGISTER2")
        Call LMap("GARegister2", "SDOrderRow", "IDGAREGISTER2")
        Call LMap("GARegister2", "SDInvoiceRow", "IDGAREGISTER2")
        Call LMap("GARegister2", "PDOrderRow", "IDGAREGISTER2")
        Call LMap("GARegister2", "PDInvoiceRow", "IDGAREGISTER2")
        Call LMap("GARegister2", "VDVoucherRow", "IDGAREGISTER2")
        Call LMap("GARegister2", "VDVoucherAddEntry", "IDC_GAREGISTER2")
        Call LMap("GARegister2", "VDVoucherAddEntry", "IDD_GAREGISTER2")
        Call LMap("GARegister2", "BQClosingRelationRow", "IDGAREGISTER2")
        Call LMap("GARegister2", "BQClosingRelation", "IDGAREGISTER2")
        Call LMap("GARegister2", "BDBookingORow", "IDC_GAREGISTER2")
        Call LMap("GARegister2", "BDBookingORow", "IDD_GAREGISTER2")
        Call LMap("GARegister2", "BBookingRow", "IDC_GAREGISTER2")
        Call LMap("GARegister2", "BBookingRow", "IDD_GAREGISTER2")
        Call LMap("GARegister2", "GDocument", "IDGAREGISTER2")
        Call LMap("GARegister2", "GUDocumentRow", "IDGAREGISTER2")
        Call LMap("GARegister2", "GDDraftRow", "IDGAREGISTER2")
        Call LMap("GARegister2", "GRArtCompletionRow", "IDGAREGISTER2")
        Call LMap("GARegister2", "GRArtCompletion", "IDGAREGISTER2")
        Call LMap("GARegister2", "CADocRow", "IDSENDERGAREGISTER2")
        Call LMap("GARegister2", "CADocRow", "IDRECEIVERGAREGISTER2")
        Call LMap("GARegister1", "WRShiftRow", "IDGAREGISTER1")
        Call LMap("GARegister1", "WRScheduleRecRow", "IDGAREGISTER1")
        Call LMap("GARegister1", "WRScheduleDoc", "IDGAREGISTER1")
        Call LMap("GARegister1", "WDocumentRow", "IDGAREGISTER1")
        Call LMap("GARegister1", "WRPersonHoldback", "IDGAREGISTER1")
        Call LMap("GARegister1", "WRPersonAccount", "IDGAREGISTER1")
        Call LMap("GARegister1", "WRPerson", "IDGAREGISTER1")
        Call LMap("GARegister1", "WRPayHoldback", "IDGAREGISTER1")
        Call LMap("GARegister1", "WRPayAccount", "IDGAREGISTER1")
        Call LMap("GARegister1", "DDStoreDRow", "IDGAREGISTER1")
        Call LMap("GARegister1", "GDContractRow", "IDGAREGISTER1")
        Call LMap("GARegister1", "GDContract", "IDGAREGISTER1")
        Call LMap("GARegister1", "SDSupplyRow", "IDGAREGISTER1")
        Call LMap("GARegister1", "SDOrderRow", "IDGAREGISTER1")
        Call LMap("GARegister1", "SDInvoiceRow", "IDGAREGISTER1")
        Call LMap("GARegister1", "PDOrderRow", "IDGAREGISTER1")
        Call LMap("GARegister1", "PDInvoiceRow", "IDGAREGISTER1")
        ' In the GARegister1 block, VDVoucherAddEntry comes before VDVoucherRow, unlike the other
        ' four GA blocks. The same three rows result.
        Call LMap("GARegister1", "VDVoucherAddEntry", "IDC_GAREGISTER1")
        Call LMap("GARegister1", "VDVoucherAddEntry", "IDD_GAREGISTER1")
        Call LMap("GARegister1", "VDVoucherRow", "IDGAREGISTER1")
        Call LMap("GARegister1", "BQClosingRelationRow", "IDGAREGISTER1")
        Call LMap("GARegister1", "BQClosingRelation", "IDGAREGISTER1")
        Call LMap("GARegister1", "BDBookingORow", "IDC_GAREGISTER1")
        Call LMap("GARegister1", "BDBookingORow", "IDD_GAREGISTER1")
        Call LMap("GARegister1", "BBookingRow", "IDC_GAREGISTER1")
        Call LMap("GARegister1", "BBookingRow", "IDD_GAREGISTER1")
        Call LMap("GARegister1", "GDocument", "IDGAREGISTER1")
        Call LMap("GARegister1", "GUDocumentRow", "IDGAREGISTER1")
        Call LMap("GARegister1", "GDDraftRow", "IDGAREGISTER1")
        Call LMap("GARegister1", "GRArtCompletionRow", "IDGAREGISTER1")
        Call LMap("GARegister1", "GRArtCompletion", "IDGAREGISTER1")
        Call LMap("GARegister1", "CADocRow", "IDSENDERGAREGISTER1")
        Call LMap("GARegister1", "CADocRow", "IDRECEIVERGAREGISTER1")
        ' After the register blocks, the list returns to types with few references each. Each
        ' group again sits under the type its columns point to.
        Call LMap("PDOrder", "DDMovement", "IDPDORDER")
        Call LMap("PDInvoiceRow", "VDVoucherRow", "IDPDINVOICEROW")
        Call LMap("DRPositionCat", "DRPosition", "IDDRPOSITIONCAT")
        ' DOPositionRow references DRPosition twice, as IDOUTPOSITION and IDINPOSITION. One
        ' DOPositionRow record can therefore point to two positions, and each column has its own
        ' row.
        Call LMap("DRPosition", "DOPositionRow", "IDOUTPOSITION")
        Call LMap("DRPosition", "DOPositionRow", "IDINPOSITION")
        Call LMap("DRPackage", "DOPositionRow", "IDDRPACKAGE")
        ' DRPackageArt points to DRPackage through IDINPACKAGE, a name that does not match the
        ' type. The row exists only because it is listed here explicitly.
        Call LMap("DRPackage", "DRPackageArt", "IDINPACKAGE")
        Call LMap("DRPackage", "DCurPosBalance", "IDDRPACKAGE")
        Call LMap("WREducation", "WRPerson", "IDWREDUCATION")
        Call LMap("WREducation", "WRPersonEducation", "IDWREDUCATION")
        ' The ER types from here on are each referenced from person tables, mostly WRPersonWork or
        ' an ERPerson table, through a column named after the type.
        Call LMap("ERWork", "WRPersonWork", "IDERWORK")
        Call LMap("ERTraining", "ERPersonTraining", "IDERTRAINING")
        Call LMap("ERSanction", "ERPersonSanction", "IDERSANCTION")
        Call LMap("ERPosition", "ERDivisionPos", "IDERPOSITION")
        Call LMap("ERPosition", "WRPersonWork", "IDERPOSITION")
        ' ERPosition is referenced from WRPerson and WRPersonWork, and WRJob was referenced from
        ' ERPosition earlier. Both links are listed, each under its own referenced type.
        Call LMap("ERPosition", "WRPerson", "IDERPOSITION")
        Call LMap("ERLanguage", "ERPersonLanguage", "IDERLANGUAGE")
        Call LMap("EREmplType", "WRPersonWork", "IDEREMPLTYPE")
        Call LMap("EREmplPlace", "WRPersonWork", "IDEREMPLPLACE")
        Call LMap("EREmploymentAct", "WRPerson", "IDEREMPLOYMENTACT")
        Call LMap("EREmploymentAct", "WRPersonWork", "IDEREMPLOYMENTACT")
        Call LMap("EREmplFreeze", "WRPerson", "IDEREMPLFREEZE")
        Call LMap("EREmplFreeze", "WRPersonWork", "IDEREMPLFREEZE")
        Call LMap("ERDocument", "ERPersonDocument", "IDERDOCUMENT")
        Call LMap("ERDivision", "WRPersonWork", "IDERDIVISION")
        Call LMap("ERDivision", "WRPerson", "IDERDIVISION")
        Call LMap("ERActivity", "ERPersonActivity", "IDERACTIVITY")
        ' VRCashDesk is referenced from VBalanceCash and VDVoucher. VRCashDesk itself holds
        ' GRDocSeries, GRCurrency, GRDepartment and BRAccount columns, which are filed in those
        ' groups.
        Call LMap("VRCashDesk", "VBalanceCash", "IDVRCASHDESK")
        Call LMap("VRCashDesk", "VDVoucher", "IDVRCASHDESK")
        ' VDVoucherRow is referenced only from WDocumentRow, while it appears many times elsewhere
        ' as the referencing table.
        Call LMap("VDVoucherRow", "WDocumentRow", "IDVDVOUCHERROW")
        ' MRWorkCentreOp and MRWorkCentre are each referenced from MO and MR tables through one
        ' column named after the type. MOFillOrder appears in both groups, and again under
        ' MROperation and MRBOMRow.
        Call LMap("MRWorkCentreOp", "MROperation", "IDMRWORKCENTREOP")
        Call LMap("MRWorkCentreOp", "MOOperation", "IDMRWORKCENTREOP")
        Call LMap("MRWorkCentreOp", "MOFillOrder", "IDMRWORKCENTREOP")
        Call LMap("MRWorkCentre", "MOWorkOrder", "IDMRWORKCENTRE")
        Call LMap("MRWorkCentre", "MRResource", "IDMRWORKCENTRE")
        Call LMap("MRWorkCentre", "MOOperation", "IDMRWORKCENTRE")
        Call LMap("MRWorkCentre", "MROperation", "IDMRWORKCENTRE")
        Call LMap("MRWorkCentre", "MOFillOrder", "IDMRWORKCENTRE")
        Call LMap("MRRoute", "MOOrder", "IDMRROUTE")
        Call LMap("MRRoute", "MRBOM", "IDMRROUTE")
        Call LMap("MRRoute", "MOOperation", "IDMRROUTE")
        ' MROperation refers to MRRoute through IDFROMROUTE. It is the only MRRoute column here
        ' whose name is not IDMRROUTE.
        Call LMap("MRRoute", "MROperation", "IDFROMROUTE")
        Call LMap("MRRoute", "SDOrderRow", "IDMRROUTE")
        Call LMap("MRResource", "MOWorkOrder", "IDMRRESOURCE")
        Call LMap("MRResource", "MOCompletion", "IDMRRESOURCE")
        Call LMap("MROperation", "MRBOMRow", "IDMROPERATION")
        Call LMap("MROperation", "MOOperation", "IDMROPERATION")
        Call LMap("MROperation", "MOFillOrder", "IDMROPERATION")
        ' MRCapacity is referenced from MRResource and MRWorkCentre, both of which are referenced
        ' types earlier in the list.
        Call LMap("MRCapacity", "MRResource", "IDMRCAPACITY")
        Call LMap("MRCapacity", "MRWorkCentre", "IDMRCAPACITY")
        Call LMap("MRBOMRow", "MOFillOrder", "IDMRBOMROW")
        Call LMap("MRBOM", "SDOrderRow", "IDMRBOM")
        ' FQDescCustomRow holds eleven columns, IDFRTAXONOMYTYPE1 to IDFRTAXONOMYTYPE11, each
        ' pointing to FRTaxonomyType and each listed separately.
        Call LMap("FRTaxonomyType", "FQDescCustomRow", "IDFRTAXONOMYTYPE11")
        Call LMap("FRTaxonomyType", "FQDescCustomRow", "IDFRTAXONOMYTYPE10")
        Call LMap("FRTaxonomyType", "FQDescCustomRow", "IDFRTAXONOMYTYPE9")
        Call LMap("FRTaxonomyType", "FQDescCustomRow", "IDFRTAXONOMYTYPE8")
        Call LMap("FRTaxonomyType", "FQDescCustomRow", "IDFRTAXONOMYTYPE7")
        Call LMap("FRTaxonomyType", "FQDescCustomRow", "IDFRTAXONOMYTYPE6")
        Call LMap("FRTaxonomyType", "FQDescCustomRow", "IDFRTAXONOMYTYPE5")
        Call LMap("FRTaxonomyType", "FQDescCustomRow", "IDFRTAXONOMYTYPE4")
        Call LMap("FRTaxonomyType", "FQDescCustomRow", "IDFRTAXONOMYTYPE3")
        Call LMap("FRTaxonomyType", "FQDescCustomRow", "IDFRTAXONOMYTYPE2")
        Call LMap("FRTaxonomyType", "FQDescCustomRow", "IDFRTAXONOMYTYPE1")
        ' FRTaxonomyPeriod is referenced from five FR and FQ tables through IDFRTAXONOMYPERIOD.
        ' FQDescCustomRow appears here as well as in the eleven-column FRTaxonomyType group.
        Call LMap("FRTaxonomyPeriod", "FRDescriptionCol", "IDFRTAXONOMYPERIOD")
        Call LMap("FRTaxonomyPeriod", "FRDescriptionRow", "IDFRTAXONOMYPERIOD")
        Call LMap("FRTaxonomyPeriod", "FRDescriptionPeriod", "IDFRTAXONOMYPERIOD")
        Call LMap("FRTaxonomyPeriod", "FQDescCustomRow", "IDFRTAXONOMYPERIOD")
        Call LMap("FRTaxonomyPeriod", "FRDescription", "IDFRTAXONOMYPERIOD")
        ' FRTaxonomy is referenced through IDFRTAXONOMY and also through IDALLOCATION,
        ' IDHYPERCUBE, IDDIMENSION and IDELEMENT. All these columns are filed under FRTaxonomy, 11
        ' rows across five tables.
        Call LMap("FRTaxonomy", "FQDescRow", "IDFRTAXONOMY")
        Call LMap("FRTaxonomy", "FRDescriptionRow", "IDALLOCATION")
        Call LMap("FRTaxonomy", "FRDescriptionRow", "IDHYPERCUBE")
        Call LMap("FRTaxonomy", "FRDescriptionRow", "IDDIMENSION")
        Call LMap("FRTaxonomy", "FRDescriptionRow", "IDFRTAXONOMY")
        Call LMap("FRTaxonomy", "FRDescriptionCol", "IDHYPERCUBE")
        Call LMap("FRTaxonomy", "FRDescriptionCol", "IDDIMENSION")
        Call LMap("FRTaxonomy", "FRDescriptionCol", "IDFRTAXONOMY")
        Call LMap("FRTaxonomy", "FRTaxonomySubst", "IDDIMENSION")
        Call LMap("FRTaxonomy", "FRTaxonomySubst", "IDELEMENT")
        Call LMap("FRTaxonomy", "FRTaxonomyType", "IDELEMENT")
        Call LMap("FRRole", "FRDescription", "IDFRROLE")
        ' FRFormula references four description types, one column each, each named after its type.
        Call LMap("FRDescriptionRow", "FRFormula", "IDFRDESCRIPTIONROW")
        Call LMap("FRDescriptionPeriod", "FRFormula", "IDFRDESCRIPTIONPERIOD")
        Call LMap("FRDescriptionCol", "FRFormula", "IDFRDESCRIPTIONCOL")
        Call LMap("FRDescription", "FRFormula", "IDFRDESCRIPTION")
        ' EREmployeeCat is referenced from three tables. SAFNoteCondition and SAFNoteRow also
        ' appear under EREmployee, so each holds both an employee column and an employee category
        ' column.
        Call LMap("EREmployeeCat", "SAFNoteCondition", "IDEREMPLOYEECAT")
        Call LMap("EREmployeeCat", "SAFNoteRow", "IDEREMPLOYEECAT")
        Call LMap("EREmployeeCat", "WRScheduleDoc", "IDEREMPLOYEECAT")
        ' The first EREmployee rows use IDEREMPLOYEE. The IDWORKER rows that follow belong to the
        ' same group, and the SAFType value EREmployee is what ties them together.
        Call LMap("EREmployee", "ERPersonTraining", "IDEREMPLOYEE")
        Call LMap("EREmployee", "ERPersonActivity", "IDEREMPLOYEE")
        Call LMap("EREmployee", "ERPersonSanction", "IDEREMPLOYEE")
        Call LMap("EREmployee", "WRPersonWork", "IDEREMPLOYEE")
        Call LMap("EREmployee", "SAFNoteCondition", "IDEREMPLOYEE")
        ' EREmployee is referenced through IDWORKER in most tables and through IDEREMPLOYEE in
        ' others. GDContract, GDocument and MOWorkOrder hold both columns, so each gets two rows.
        Call LMap("EREmployee", "GDContractRow", "IDWORKER")
        Call LMap("EREmployee", "GRArtCompletionRow", "IDWORKER")
        Call LMap("EREmployee", "GRArtCompletion", "IDWORKER")
        Call LMap("EREmployee", "WRShiftRow", "IDWORKER")
        Call LMap("EREmployee", "WRScheduleRecRow", "IDWORKER")
        Call LMap("EREmployee", "WRScheduleDoc", "IDWORKER")
        Call LMap("EREmployee", "WDocumentRow", "IDWORKER")
        Call LMap("EREmployee", "WRPersonHoldback", "IDWORKER")
        Call LMap("EREmployee", "WRPersonAccount", "IDWORKER")
        Call LMap("EREmployee", "WRPerson", "IDWORKER")
        Call LMap("EREmployee", "WRPayHoldback", "IDWORKER")
        Call LMap("EREmployee", "WRPayAccount", "IDWORKER")
        Call LMap("EREmployee", "SAFNoteRow", "IDEREMPLOYEE")
        Call LMap("EREmployee", "SAFNote", "IDEREMPLOYEE")
        Call LMap("EREmployee", "DDStoreDRow", "IDWORKER")
        Call LMap("EREmployee", "GDContract", "IDWORKER")
        Call LMap("EREmployee", "GDContract", "IDEREMPLOYEE")
        Call LMap("EREmployee", "SDSupplyRow", "IDWORKER")
        Call LMap("EREmployee", "SDOrderRow", "IDWORKER")
        Call LMap("EREmployee", "SDInvoiceRow", "IDWORKER")
        Call LMap("EREmployee", "PDOrderRow", "IDWORKER")
        Call LMap("EREmployee", "PDInvoiceRow", "IDWORKER")
        Call LMap("EREmployee", "DOPositionRow", "IDWORKER")
        Call LMap("EREmployee", "DOPosition", "IDWORKER")
        ' ERPersonSupplies references EREmployee twice, as IDDELIVERER and IDRECEIVER. Neither
        ' column is named after the type.
        Call LMap("EREmployee", "ERPersonSupplies", "IDDELIVERER")
        Call LMap("EREmployee", "ERPersonSupplies", "IDRECEIVER")
        Call LMap("EREmployee", "VDVoucherAddEntry", "IDWORKER")
        Call LMap("EREmployee", "VDVoucherRow", "IDWORKER")
        Call LMap("EREmployee", "MOWorkOrder", "IDWORKER")
        Call LMap("EREmployee", "MOWorkOrder", "IDEREMPLOYEE")
        ' MOCompletion holds IDWORKER2 and IDWORKER, and MOWorkOrder holds IDWORKER and
        ' IDEREMPLOYEE, so each table gets two rows in this group.
        Call LMap("EREmployee", "MOCompletion", "IDWORKER2")
        Call LMap("EREmployee", "MOCompletion", "IDWORKER")
        Call LMap("EREmployee", "MOOperation", "IDEREMPLOYEE")
        Call LMap("EREmployee", "MRResource", "IDWORKER")
        Call LMap("EREmployee", "MOFillOrder", "IDWORKER")
        Call LMap("EREmployee", "SAFUser", "IDEREMPLOYEE")
        Call LMap("EREmployee", "BQClosingRelationRow", "IDEREMPLOYEE")
        Call LMap("EREmployee", "BDBookingORow", "IDWORKER")
        Call LMap("EREmployee", "BBookingRow", "IDWORKER")
        Call LMap("EREmployee", "BBooking", "IDEREMPLOYEE")
        Call LMap("EREmployee", "GDocument", "IDEREMPLOYEE")
        Call LMap("EREmployee", "GDocument", "IDWORKER")
        Call LMap("EREmployee", "GUDocumentRow", "IDWORKER")
        Call LMap("EREmployee", "GDDraftRow", "IDWORKER")
        ' CADocRow and GRCompany each hold two EREmployee columns with role names:
        ' IDRECEIVERWORKER and IDSENDERWORKER in CADocRow, IDPURCHASINGAGENT and IDSALESMANAGER in
        ' GRCompany.
        Call LMap("EREmployee", "CADocRow", "IDRECEIVERWORKER")
        Call LMap("EREmployee", "CADocRow", "IDSENDERWORKER")
        Call LMap("EREmployee", "GRCompany", "IDPURCHASINGAGENT")
        Call LMap("EREmployee", "GRCompany", "IDSALESMANAGER")
        ' GRTermPayment has 14 rows, and GRCompany holds both IDGRTERMPAYMENTP and
        ' IDGRTERMPAYMENT. GRTermDelivery lists the same tables except GRCompanyPriceCat, 13 rows.
        Call LMap("GRTermPayment", "PDReceiptD", "IDGRTERMPAYMENT")
        Call LMap("GRTermPayment", "SDConsignmD", "IDGRTERMPAYMENT")
        Call LMap("GRTermPayment", "GDContract", "IDGRTERMPAYMENT")
        Call LMap("GRTermPayment", "SDSupply", "IDGRTERMPAYMENT")
        Call LMap("GRTermPayment", "SDOrder", "IDGRTERMPAYMENT")
        Call LMap("GRTermPayment", "SDInvoice", "IDGRTERMPAYMENT")
        Call LMap("GRTermPayment", "PDOrder", "IDGRTERMPAYMENT")
        Call LMap("GRTermPayment", "PDInvoice", "IDGRTERMPAYMENT")
        Call LMap("GRTermPayment", "GUDocument", "IDGRTERMPAYMENT")
        Call LMap("GRTermPayment", "GDDraft", "IDGRTERMPAYMENT")
        Call LMap("GRTermPayment", "CADocument", "IDGRTERMPAYMENT")
        Call LMap("GRTermPayment", "GRCompanyPriceCat", "IDGRTERMPAYMENT")
        Call LMap("GRTermPayment", "GRCompany", "IDGRTERMPAYMENTP")
        Call LMap("GRTermPayment", "GRCompany", "IDGRTERMPAYMENT")
        Call LMap("GRTermDelivery", "PDReceiptD", "IDGRTERMDELIVERY")
        Call LMap("GRTermDelivery", "SDConsignmD", "IDGRTERMDELIVERY")
        Call LMap("GRTermDelivery", "GDContract", "IDGRTERMDELIVERY")
        Call LMap("GRTermDelivery", "SDSupply", "IDGRTERMDELIVERY")
        Call LMap("GRTermDelivery", "SDOrder", "IDGRTERMDELIVERY")
        Call LMap("GRTermDelivery", "SDInvoice", "IDGRTERMDELIVERY")
        Call LMap("GRTermDelivery", "PDOrder", "IDGRTERMDELIVERY")
        Call LMap("GRTermDelivery", "PDInvoice", "IDGRTERMDELIVERY")
        Call LMap("GRTermDelivery", "GUDocument", "IDGRTERMDELIVERY")
        Call LMap("GRTermDelivery", "GDDraft", "IDGRTERMDELIVERY")
        Call LMap("GRTermDelivery", "CADocument", "IDGRTERMDELIVERY")
        Call LMap("GRTermDelivery", "GRCompany", "IDGRTERMDELIVERYP")
        Call LMap("GRTermDelivery", "GRCompany", "IDGRTERMDELIVERY")
        ' GRReport is referenced through IDDEFAULTREPORT from WQStatement, WQList, BQStatement and
        ' BQList, and through IDGRREPORT from three other tables.
        Call LMap("GRReport", "WQStatement", "IDDEFAULTREPORT")
        Call LMap("GRReport", "WQList", "IDDEFAULTREPORT")
        Call LMap("GRReport", "BQStatement", "IDDEFAULTREPORT")
        Call LMap("GRReport", "BQList", "IDDEFAULTREPORT")
        Call LMap("GRReport", "SAFShortcut", "IDGRREPORT")
        Call LMap("GRReport", "SAFUDefault", "IDGRREPORT")
        Call LMap("GRReport", "GRCompReport", "IDGRREPORT")
        ' GRDocType is referenced from WDocument through IDPAYOUTDOCTYPE. The GRDocSeries group
        ' uses IDPAYOUTDOCSERIES in the same table.
        Call LMap("GRDocType", "GRFilter", "IDGRDOCTYPE")
        Call LMap("GRDocType", "WDocument", "IDPAYOUTDOCTYPE")
        Call LMap("GRDocType", "BBooking", "IDGRDOCTYPE")
        Call LMap("GRDocType", "GRReport", "IDGRDOCTYPE")
        Call LMap("GRDocType", "GDocument", "IDGRDOCTYPE")
        ' GRBankAccount and VRCashDesk each hold an OUT and an IN GRDocSeries column, so each
        ' table gets two rows.
        Call LMap("GRDocSeries", "GRBankAccount", "IDGRDOCSERIESOUT")
        Call LMap("GRDocSeries", "GRBankAccount", "IDGRDOCSERIESIN")
        Call LMap("GRDocSeries", "VRCashDesk", "IDGRDOCSERIESOUT")
        Call LMap("GRDocSeries", "VRCashDesk", "IDGRDOCSERIESIN")
        Call LMap("GRDocSeries", "WDocument", "IDPAYOUTDOCSERIES")
        Call LMap("GRDocSeries", "GDContract", "IDGRDOCSERIES")
        Call LMap("GRDocSeries", "MOWorkOrder", "IDGRDOCSERIES")
        Call LMap("GRDocSeries", "MOOrder", "IDGRDOCSERIES")
        Call LMap("GRDocSeries", "GDocument", "IDGRDOCSERIES")
        ' GRCurrency is referenced through IDSTATCURRENCY from DDStoreDRow, GDDraftRow and the SD
        ' and PD row tables, and through IDGRCURRENCY from most others. VDVoucherRow holds both
        ' IDPCURRENCY and IDGRCURRENCY.
        Call LMap("GRCurrency", "GRCPriceList", "IDGRCURRENCY")
        Call LMap("GRCurrency", "DDStoreDRow", "IDSTATCURRENCY")
        Call LMap("GRCurrency", "GDContract", "IDGRCURRENCY")
        Call LMap("GRCurrency", "SDSupplyRow", "IDSTATCURRENCY")
        Call LMap("GRCurrency", "SDOrderRow", "IDSTATCURRENCY")
        Call LMap("GRCurrency", "SDInvoiceRow", "IDSTATCURRENCY")
        Call LMap("GRCurrency", "PDOrderRow", "IDSTATCURRENCY")
        Call LMap("GRCurrency", "PDInvoiceRow", "IDSTATCURRENCY")
        Call LMap("GRCurrency", "VDVoucherRow", "IDPCURRENCY")
        Call LMap("GRCurrency", "VDVoucherRow", "IDGRCURRENCY")
        Call LMap("GRCurrency", "VRCashDesk", "IDGRCURRENCY")
        Call LMap("GRCurrency", "VBalanceCash", "IDGRCURRENCY")
        Call LMap("GRCurrency", "VBalanceBank", "IDGRCURRENCY")
        Call LMap("GRCurrency", "FRTaxonomyPeriod", "IDGRCURRENCY")
        Call LMap("GRCurrency", "BBooking", "IDGRCURRENCY")
        Call LMap("GRCurrency", "GDocument", "IDGRCURRENCY")
        Call LMap("GRCurrency", "GDDraftRow", "IDSTATCURRENCY")
        Call LMap("GRCurrency", "GRPriceList", "IDGRCURRENCY")
        Call LMap("GRCurrency", "GRBankAccount", "IDGRCURRENCY")
        Call LMap("GRCurrency", "GRCompany", "IDGRCURRENCY")
        Call LMap("GRCommentType", "GRComment", "IDGRCOMMENTTYPE")
        ' GDocument is referenced from DOPosition through IDGDOCUMENT and from two tables through
        ' IDSOURCEDOC. GDocument itself is a referencing table in most later groups.
        Call LMap("GDocument", "DOPosition", "IDGDOCUMENT")
        Call LMap("GDocument", "BDBookingO", "IDSOURCEDOC")
        Call LMap("GDocument", "VDVoucherRow", "IDSOURCEDOC")
        ' GRCompContPerson is referenced from 11 tables, one column each, all named
        ' IDGRCOMPCONTPERSON.
        Call LMap("GRCompContPerson", "PDReceiptD", "IDGRCOMPCONTPERSON")
        Call LMap("GRCompContPerson", "SDConsignmD", "IDGRCOMPCONTPERSON")
        Call LMap("GRCompContPerson", "GDContract", "IDGRCOMPCONTPERSON")
        Call LMap("GRCompContPerson", "SDSupply", "IDGRCOMPCONTPERSON")
        Call LMap("GRCompContPerson", "SDOrder", "IDGRCOMPCONTPERSON")
        Call LMap("GRCompContPerson", "SDInvoice", "IDGRCOMPCONTPERSON")
        Call LMap("GRCompContPerson", "PDOrder", "IDGRCOMPCONTPERSON")
        Call LMap("GRCompContPerson", "PDInvoice", "IDGRCOMPCONTPERSON")
        Call LMap("GRCompContPerson", "GUDocument", "IDGRCOMPCONTPERSON")
        Call LMap("GRCompContPerson", "GDDraft", "IDGRCOMPCONTPERSON")
        Call LMap("GRCompContPerson", "CADocument", "IDGRCOMPCONTPERSON")
        ' GRCompany holds two price category columns, IDGRCOMPANYPRICECATP and
        ' IDGRCOMPANYPRICECAT. The same trailing-P pairing appears on GRCompany for the term of
        ' payment, term of delivery and price list columns.
        Call LMap("GRCompanyPriceCat", "GRCompany", "IDGRCOMPANYPRICECATP")
        Call LMap("GRCompanyPriceCat", "GRCompany", "IDGRCOMPANYPRICECAT")
        ' Most GRCompany rows use IDGRCOMPANY. GDContract and GDocument each add IDPARTNER and
        ' IDOWNER, for three rows each, and SAFUser uses IDPARTNER alone.
        Call LMap("GRCompany", "WRTSDL3_4", "IDGRCOMPANY")
        Call LMap("GRCompany", "GRObjectCatRel", "IDGRCOMPANY")
        Call LMap("GRCompany", "WRPersonINFEducation", "IDGRCOMPANY")
        Call LMap("GRCompany", "GRArtCompletionRow", "IDGRCOMPANY")
        Call LMap("GRCompany", "GRArtCompletion", "IDGRCOMPANY")
        Call LMap("GRCompany", "WRTSDL7_500_15", "IDGRCOMPANY")
        Call LMap("GRCompany", "WRTSDL7_400_15", "IDGRCOMPANY")
        Call LMap("GRCompany", "WRTSDL7_200_15", "IDGRCOMPANY")
        Call LMap("GRCompany", "WRTSDL7_100_15", "IDGRCOMPANY")
        Call LMap("GRCompany", "WRTSDL6_200_15", "IDGRCOMPANY")
        Call LMap("GRCompany", "WRTSDL3_3_15", "IDGRCOMPANY")
        Call LMap("GRCompany", "WRTSDL3_2_15", "IDGRCOMPANY")
        Call LMap("GRCompany", "DRStore", "IDGRCOMPANY")
        Call LMap("GRCompany", "WRShiftRow", "IDGRCOMPANY")
        Call LMap("GRCompany", "WRScheduleRecRow", "IDGRCOMPANY")
        Call LMap("GRCompany", "WRScheduleDoc", "IDGRCOMPANY")
        Call LMap("GRCompany", "WDocumentRow", "IDGRCOMPANY")
        Call LMap("GRCompany", "WRPersonHoldback", "IDGRCOMPANY")
        Call LMap("GRCompany", "WRPersonAccount", "IDGRCOMPANY")
        Call LMap("GRCompany", "WRPerson", "IDGRCOMPANY")
        Call LMap("GRCompany", "WRPayHoldback", "IDGRCOMPANY")
        Call LMap("GRCompany", "WRPayAccount", "IDGRCOMPANY")
        Call LMap("GRCompany", "SAFUser", "IDPARTNER")
        Call LMap("GRCompany", "DDStoreDRow", "IDGRCOMPANY")
        Call LMap("GRCompany", "GDContract", "IDPARTNER")
        Call LMap("GRCompany", "GDContract", "IDOWNER")
        Call LMap("GRCompany", "GDContract", "IDGRCOMPANY")
        Call LMap("GRCompany", "SDSupplyRow", "IDGRCOMPANY")
        Call LMap("GRCompany", "SDOrderRow", "IDGRCOMPANY")
        Call LMap("GRCompany", "SDInvoiceRow", "IDGRCOMPANY")
        Call LMap("GRCompany", "PDOrderRow", "IDGRCOMPANY")
        Call LMap("GRCompany", "PDInvoiceRow", "IDGRCOMPANY")
        Call LMap("GRCompany", "VDVoucherRow", "IDGRCOMPANY")
        ' VDVoucherAddEntry, BDBookingORow and BBookingRow reference GRCompany through IDC_ and
        ' IDD_ pairs, the same pattern as in the GA register blocks.
        Call LMap("GRCompany", "VDVoucherAddEntry", "IDC_GRCOMPANY")
        Call LMap("GRCompany", "VDVoucherAddEntry", "IDD_GRCOMPANY")
        Call LMap("GRCompany", "BQClosingRelationRow", "IDGRCOMPANY")
        Call LMap("GRCompany", "BQClosingRelation", "IDGRCOMPANY")
        Call LMap("GRCompany", "BDBookingORow", "IDC_GRCOMPANY")
        Call LMap("GRCompany", "BDBookingORow", "IDD_GRCOMPANY")
        Call LMap("GRCompany", "BBookingRow", "IDC_GRCOMPANY")
        Call LMap("GRCompany", "BBookingRow", "IDD_GRCOMPANY")
        Call LMap("GRCompany", "GDocument", "IDGRCOMPANY")
        Call LMap("GRCompany", "GDocument", "IDPARTNER")
        Call LMap("GRCompany", "GDocument", "IDOWNER")
        Call LMap("GRCompany", "GUDocumentRow", "IDGRCOMPANY")
        Call LMap("GRCompany", "GDDraftRow", "IDGRCOMPANY")
        Call LMap("GRCompany", "CADocRow", "IDGRCOMPANY")
        Call LMap("GRCompany", "GRArticle", "IDGRCOMPANY")
        ' GRTax points to GRCompany through IDTAXPAYER, and GRBankAccount points to it through
        ' IDACCOUNTHOLDER. Both rows can be found by type but not by column name.
        Call LMap("GRCompany", "GRTax", "IDTAXPAYER")
        Call LMap("GRCompany", "GRProject", "IDGRCOMPANY")
        Call LMap("GRCompany", "GRBankAccount", "IDACCOUNTHOLDER")
        ' GRBankAccount is referenced by GDocument twice, as IDOWNERBACC and IDPARTNERBACC, and
        ' once each by VBalanceBank and SAFUser.
        Call LMap("GRBankAccount", "VBalanceBank", "IDGRBANKACCOUNT")
        Call LMap("GRBankAccount", "SAFUser", "IDGRBANKACCOUNT")
        Call LMap("GRBankAccount", "GDocument", "IDOWNERBACC")
        Call LMap("GRBankAccount", "GDocument", "IDPARTNERBACC")
        ' WRPerson holds three GRBank columns, listed from IDGRBANK3 down to IDGRBANK.
        Call LMap("GRBank", "WRPerson", "IDGRBANK3")
        Call LMap("GRBank", "WRPerson", "IDGRBANK2")
        Call LMap("GRBank", "WRPerson", "IDGRBANK")
        ' CRCapitalAssetsCat is referenced twice from CADocRow, as receiver and sender category,
        ' and once from CRCapitalAssets.
        Call LMap("CRCapitalAssetsCat", "CADocRow", "IDRECEIVERCACAT")
        Call LMap("CRCapitalAssetsCat", "CADocRow", "IDSENDERCACAT")
        Call LMap("CRCapitalAssetsCat", "CRCapitalAssets", "IDCRCAPITALASSETSCAT")
        Call LMap("CRCapitalAssets", "CADocRow", "IDCRCAPITALASSETS")
        ' GRUnit is referenced through IDGRUNIT from most tables. MRWorkCentreOp, MROperation and
        ' MOFillOrder add IDSETUPUNIT, and DRPackage and DRPosition add IDWEIGHTUNIT, so each of
        ' those tables gets two rows.
        Call LMap("GRUnit", "MRWorkCentreOp", "IDSETUPUNIT")
        Call LMap("GRUnit", "MRWorkCentreOp", "IDGRUNIT")
        Call LMap("GRUnit", "DDStoreDRow", "IDGRUNIT")
        Call LMap("GRUnit", "GDContractRow", "IDGRUNIT")
        Call LMap("GRUnit", "SDSupplyRow", "IDGRUNIT")
        Call LMap("GRUnit", "SDOrderRow", "IDGRUNIT")
        Call LMap("GRUnit", "SDInvoiceRow", "IDGRUNIT")
        Call LMap("GRUnit", "PDOrderRow", "IDGRUNIT")
        Call LMap("GRUnit", "PDInvoiceRow", "IDGRUNIT")
        Call LMap("GRUnit", "DRPackage", "IDWEIGHTUNIT")
        Call LMap("GRUnit", "DRPackage", "IDGRUNIT")
        Call LMap("GRUnit", "DRPosition", "IDWEIGHTUNIT")
        Call LMap("GRUnit", "DRPosition", "IDGRUNIT")
        Call LMap("GRUnit", "MRBOMRow", "IDGRUNIT")
        Call LMap("GRUnit", "MOMaterial", "IDGRUNIT")
        Call LMap("GRUnit", "MOBOM", "IDGRUNIT")
        Call LMap("GRUnit", "MROperation", "IDSETUPUNIT")
        Call LMap("GRUnit", "MROperation", "IDGRUNIT")
        Call LMap("GRUnit", "MOFillOrder", "IDSETUPUNIT")
        Call LMap("GRUnit", "MOFillOrder", "IDGRUNIT")
        Call LMap("GRUnit", "GUDocumentRow", "IDGRUNIT")
        Call LMap("GRUnit", "GDDraftRow", "IDGRUNIT")
        Call LMap("GRUnit", "CRCapitalAssets", "IDGRUNIT")
        Call LMap("GRUnit", "CADocRow", "IDGRUNIT")
        Call LMap("GRUnit", "GRClassRow", "IDGRUNIT")
        Call LMap("GRUnit", "GRPriceListRel", "IDGRUNIT")
        Call LMap("GRUnit", "GRCPriceListRel", "IDGRUNIT")
        Call LMap("GRUnit", "GRBarCode", "IDGRUNIT")
        Call LMap("GRUnit", "DRIntrCNCode", "IDGRUNIT")
        Call LMap("GRUnit", "GRArtCompletionRow", "IDGRUNIT")
        Call LMap("GRUnit", "GRArticle", "IDGRUNIT")
        ' GRTax is referenced through IDGRTAX. PDInvoiceRow and GDDraftRow also hold IDRETAILTAX,
        ' which gives them two rows each.
        Call LMap("GRTax", "GDTax", "IDGRTAX")
        Call LMap("GRTax", "DDStoreDRow", "IDGRTAX")
        Call LMap("GRTax", "GDContractRow", "IDGRTAX")
        Call LMap("GRTax", "GDContract", "IDGRTAX")
        Call LMap("GRTax", "SDSupplyRow", "IDGRTAX")
        Call LMap("GRTax", "SDOrderRow", "IDGRTAX")
        Call LMap("GRTax", "SDInvoiceRow", "IDGRTAX")
        Call LMap("GRTax", "PDOrderRow", "IDGRTAX")
        Call LMap("GRTax", "PDInvoiceRow", "IDRETAILTAX")
        Call LMap("GRTax", "PDInvoiceRow", "IDGRTAX")
        Call LMap("GRTax", "VDVoucherAddEntry", "IDGRTAX")
        Call LMap("GRTax", "BQClosingRelationRow", "IDGRTAX")
        Call LMap("GRTax", "BDBookingORow", "IDGRTAX")
        Call LMap("GRTax", "BBookingRow", "IDGRTAX")
        Call LMap("GRTax", "GDocument", "IDGRTAX")
        Call LMap("GRTax", "GUDocumentRow", "IDGRTAX")
        Call LMap("GRTax", "GDDraftRow", "IDRETAILTAX")
        Call LMap("GRTax", "GDDraftRow", "IDGRTAX")
        Call LMap("GRTax", "CADocRow", "IDGRTAX")
        Call LMap("GRTax", "GRArticle", "IDGRTAX")
        Call LMap("GRTax", "GRCompany", "IDGRTAX")
        ' GRProject uses IDGRPROJECT, IDC_ and IDD_ pairs in VDVoucherAddEntry, BDBookingORow and
        ' BBookingRow, and separate receiver and sender columns in CADocRow.
        Call LMap("GRProject", "GRObjectCatRel", "IDGRPROJECT")
        Call LMap("GRProject", "GRArtCompletionRow", "IDGRPROJECT")
        Call LMap("GRProject", "GRArtCompletion", "IDGRPROJECT")
        Call LMap("GRProject", "WRShiftRow", "IDGRPROJECT")
        Call LMap("GRProject", "WRScheduleRecRow", "IDGRPROJECT")
        Call LMap("GRProject", "WRScheduleDoc", "IDGRPROJECT")
        Call LMap("GRProject", "WDocumentRow", "IDGRPROJECT")
        Call LMap("GRProject", "WRPersonHoldback", "IDGRPROJECT")
        Call LMap("GRProject", "WRPersonAccount", "IDGRPROJECT")
        Call LMap("GRProject", "WRPerson", "IDGRPROJECT")
        Call LMap("GRProject", "WRPayHoldback", "IDGRPROJECT")
        Call LMap("GRProject", "WRPayAccount", "IDGRPROJECT")
        Call LMap("GRProject", "DDStoreDRow", "IDGRPROJECT")
        Call LMap("GRProject", "GDContractRow", "IDGRPROJECT")
        Call LMap("GRProject", "GDContract", "IDGRPROJECT")
        Call LMap("GRProject", "SDSupplyRow", "IDGRPROJECT")
        Call LMap("GRProject", "SDOrderRow", "IDGRPROJECT")
        Call LMap("GRProject", "SDInvoiceRow", "IDGRPROJECT")
        Call LMap("GRProject", "PDOrderRow", "IDGRPROJECT")
        Call LMap("GRProject", "PDInvoiceRow", "IDGRPROJECT")
        Call LMap("GRProject", "VDVoucherRow", "IDGRPROJECT")
        Call LMap("GRProject", "VDVoucherAddEntry", "IDC_GRPROJECT")
        Call LMap("GRProject", "VDVoucherAddEntry", "IDD_GRPROJECT")
        Call LMap("GRProject", "BQClosingRelationRow", "IDGRPROJECT")
        Call LMap("GRProject", "BQClosingRelation", "IDGRPROJECT")
        Call LMap("GRProject", "BDBookingORow", "IDC_GRPROJECT")
        Call LMap("GRProject", "BDBookingORow", "IDD_GRPROJECT")
        Call LMap("GRProject", "BBookingRow", "IDC_GRPROJECT")
        Call LMap("GRProject", "BBookingRow", "IDD_GRPROJECT")
        Call LMap("GRProject", "GDocument", "IDGRPROJECT")
        Call LMap("GRProject", "GUDocumentRow", "IDGRPROJECT")
        Call LMap("GRProject", "GDDraftRow", "IDGRPROJECT")
        Call LMap("GRProject", "CADocRow", "IDRECEIVERPROJECT")
        Call LMap("GRProject", "CADocRow", "IDSENDERPROJECT")
        ' GRPriceList has two rows for GRCompanyPriceCat: IDBASEPRICELIST here and IDGRPRICELIST
        ' later in the group. Their distance apart has no effect, since each call is an
        ' independent insert.
        Call LMap("GRPriceList", "GRCompanyPriceCat", "IDBASEPRICELIST")
        Call LMap("GRPriceList", "GRCPriceList", "IDGRPRICELIST")
        Call LMap("GRPriceList", "PDReceiptD", "IDGRPRICELIST")
        Call LMap("GRPriceList", "DDStoreDRow", "IDGRPRICELIST")
        Call LMap("GRPriceList", "SDConsignmD", "IDGRPRICELIST")
        Call LMap("GRPriceList", "GDContract", "IDGRPRICELIST")
        Call LMap("GRPriceList", "SDSupplyRow", "IDGRPRICELIST")
        Call LMap("GRPriceList", "SDSupply", "IDGRPRICELIST")
        Call LMap("GRPriceList", "SDOrderRow", "IDGRPRICELIST")
        Call LMap("GRPriceList", "SDOrder", "IDGRPRICELIST")
        Call LMap("GRPriceList", "SDInvoiceRow", "IDGRPRICELIST")
        Call LMap("GRPriceList", "SDInvoice", "IDGRPRICELIST")
        Call LMap("GRPriceList", "PDOrder", "IDGRPRICELIST")
        Call LMap("GRPriceList", "PDInvoice", "IDGRPRICELIST")
        Call LMap("GRPriceList", "GUDocument", "IDGRPRICELIST")
        Call LMap("GRPriceList", "GDDraft", "IDGRPRICELIST")
        Call LMap("GRPriceList", "DRStore", "IDGRPRICELIST")
        ' DRStore holds IDGRPRICELIST and IDCOMPLPRICELIST. GRCompany holds three price list
        ' columns, with the suffixes C, P and none.
        Call LMap("GRPriceList", "DRStore", "IDCOMPLPRICELIST")
        Call LMap("GRPriceList", "GRCompanyPriceCat", "IDGRPRICELIST")
        Call LMap("GRPriceList", "GRArticlePriceCat", "IDGRPRICELIST")
        Call LMap("GRPriceList", "GRCompany", "IDGRPRICELISTC")
        Call LMap("GRPriceList", "GRCompany", "IDGRPRICELISTP")
        Call LMap("GRPriceList", "GRCompany", "IDGRPRICELIST")
        ' GRDepartment follows the GRProject pattern, with IDC_ and IDD_ pairs and CADocRow
        ' receiver and sender columns. WRScheduleDoc also holds IDEXPENSEDEPARTMENT.
        Call LMap("GRDepartment", "GRArtCompletionRow", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "GRArtCompletion", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "VRCashDesk", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "WRShiftRow", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "WRScheduleDoc", "IDEXPENSEDEPARTMENT")
        Call LMap("GRDepartment", "WRScheduleDoc", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "WRScheduleRecRow", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "WDocumentRow", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "WRPersonHoldback", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "WRPersonAccount", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "WRPerson", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "WRPayHoldback", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "WRPayAccount", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "DDStoreDRow", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "GDContractRow", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "GDContract", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "SDSupplyRow", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "SDOrderRow", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "SDInvoiceRow", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "PDOrderRow", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "PDInvoiceRow", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "VDVoucherRow", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "VDVoucherAddEntry", "IDC_GRDEPARTMENT")
        Call LMap("GRDepartment", "VDVoucherAddEntry", "IDD_GRDEPARTMENT")
        Call LMap("GRDepartment", "BQClosingRelationRow", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "BQClosingRelation", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "BDBookingORow", "IDC_GRDEPARTMENT")
        Call LMap("GRDepartment", "BDBookingORow", "IDD_GRDEPARTMENT")
        Call LMap("GRDepartment", "BBookingRow", "IDC_GRDEPARTMENT")
        Call LMap("GRDepartment", "BBookingRow", "IDD_GRDEPARTMENT")
        Call LMap("GRDepartment", "GDocument", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "GUDocumentRow", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "GDDraftRow", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "CADocRow", "IDRECEIVERDEPARTMENT")
        Call LMap("GRDepartment", "CADocRow", "IDSENDERDEPARTMENT")
        Call LMap("GRDepartment", "GRBank", "IDGRDEPARTMENT")
        Call LMap("GRDepartment", "GRBankAccount", "IDGRDEPARTMENT")
        ' GRCPriceList is referenced from five tables, four of them row tables. SDSupply is the
        ' only table here without a Row suffix.
        Call LMap("GRCPriceList", "DDStoreDRow", "IDGRCPRICELIST")
        Call LMap("GRCPriceList", "SDSupplyRow", "IDGRCPRICELIST")
        Call LMap("GRCPriceList", "SDSupply", "IDGRCPRICELIST")
        Call LMap("GRCPriceList", "SDOrderRow", "IDGRCPRICELIST")
        Call LMap("GRCPriceList", "SDInvoiceRow", "IDGRCPRICELIST")
        ' GRClass has a single row, from GRCompany.
        Call LMap("GRClass", "GRCompany", "IDGRCLASS")
        Call LMap("GRBarCode", "DDStoreDRow", "IDGRBARCODE")
        Call LMap("GRBarCode", "SDSupplyRow", "IDGRBARCODE")
        Call LMap("GRBarCode", "SDOrderRow", "IDGRBARCODE")
        Call LMap("GRBarCode", "SDInvoiceRow", "IDGRBARCODE")
        Call LMap("GRBarCode", "PDOrderRow", "IDGRBARCODE")
        Call LMap("GRBarCode", "PDInvoiceRow", "IDGRBARCODE")
        Call LMap("GRBarCode", "GUDocumentRow", "IDGRBARCODE")
        Call LMap("GRBarCode", "GDDraftRow", "IDGRBARCODE")
        ' GRArticlePriceCat is referenced only from GRArticle. GRArticleCat, which follows, is
        ' referenced from ten tables.
        Call LMap("GRArticlePriceCat", "GRArticle", "IDGRARTICLEPRICECAT")
        Call LMap("GRArticleCat", "DDStoreDRow", "IDGRARTICLECAT")
        Call LMap("GRArticleCat", "SDSupplyRow", "IDGRARTICLECAT")
        Call LMap("GRArticleCat", "SDOrderRow", "IDGRARTICLECAT")
        Call LMap("GRArticleCat", "SDInvoiceRow", "IDGRARTICLECAT")
        Call LMap("GRArticleCat", "PDOrderRow", "IDGRARTICLECAT")
        Call LMap("GRArticleCat", "PDInvoiceRow", "IDGRARTICLECAT")
        Call LMap("GRArticleCat", "MRBOMRow", "IDGRARTICLECAT")
        Call LMap("GRArticleCat", "MOBOM", "IDGRARTICLECAT")
        Call LMap("GRArticleCat", "GUDocumentRow", "IDGRARTICLECAT")
        Call LMap("GRArticleCat", "GDDraftRow", "IDGRARTICLECAT")
        ' GRArticle is referenced through IDGRARTICLE in most tables. VDVoucherRow adds
        ' IDAPPROXDIFFARTICLE and IDRATEDIFFARTICLE, MOFillOrder adds IDPRODARTICLE, and CADocRow
        ' uses receiver and sender columns.
        Call LMap("GRArticle", "GRObjectCatRel", "IDGRARTICLE")
        Call LMap("GRArticle", "DRStockReserve", "IDGRARTICLE")
        Call LMap("GRArticle", "MOCompletion", "IDGRARTICLE")
        Call LMap("GRArticle", "WRShiftRow", "IDGRARTICLE")
        Call LMap("GRArticle", "WRScheduleRecRow", "IDGRARTICLE")
        Call LMap("GRArticle", "WRScheduleDoc", "IDGRARTICLE")
        Call LMap("GRArticle", "WDocumentRow", "IDGRARTICLE")
        Call LMap("GRArticle", "WRPersonHoldback", "IDGRARTICLE")
        Call LMap("GRArticle", "WRPersonAccount", "IDGRARTICLE")
        Call LMap("GRArticle", "WRPayHoldback", "IDGRARTICLE")
        Call LMap("GRArticle", "WRPayAccount", "IDGRARTICLE")
        Call LMap("GRArticle", "DBalanceStore", "IDGRARTICLE")
        Call LMap("GRArticle", "DCurDRStockReserve", "IDGRARTICLE")
        Call LMap("GRArticle", "DDStoreDRow", "IDGRARTICLE")
        Call LMap("GRArticle", "GRObjectCatRow", "IDGRARTICLE")
        Call LMap("GRArticle", "GDContractRow", "IDGRARTICLE")
        Call LMap("GRArticle", "GDContract", "IDGRARTICLE")
        Call LMap("GRArticle", "SDSupplyRow", "IDGRARTICLE")
        Call LMap("GRArticle", "SDInvoiceRow", "IDGRARTICLE")
        Call LMap("GRArticle", "PDOrderRow", "IDGRARTICLE")
        Call LMap("GRArticle", "PDInvoiceRow", "IDGRARTICLE")
        Call LMap("GRArticle", "DOPositionRow", "IDGRARTICLE")
        Call LMap("GRArticle", "ERPersonSupplies", "IDGRARTICLE")
        Call LMap("GRArticle", "VDVoucherRow", "IDAPPROXDIFFARTICLE")
        Call LMap("GRArticle", "VDVoucherRow", "IDRATEDIFFARTICLE")
        Call LMap("GRArticle", "VDVoucherRow", "IDGRARTICLE")
        Call LMap("GRArticle", "VDVoucherAddEntry", "IDGRARTICLE")
        Call LMap("GRArticle", "MOBOM", "IDGRARTICLE")
        Call LMap("GRArticle", "MOMaterial", "IDGRARTICLE")
        Call LMap("GRArticle", "MOOperation", "IDGRARTICLE")
        Call LMap("GRArticle", "MOOrder", "IDGRARTICLE")
        Call LMap("GRArticle", "MROperation", "IDGRARTICLE")
        Call LMap("GRArticle", "MOFillOrder", "IDPRODARTICLE")
        Call LMap("GRArticle", "MOFillOrder", "IDGRARTICLE")
        Call LMap("GRArticle", "SDOrderRow", "IDGRARTICLE")
        Call LMap("GRArticle", "MRBOMRow", "IDGRARTICLE")
        Call LMap("GRArticle", "BQClosingRelationRow", "IDGRARTICLE")
        Call LMap("GRArticle", "BDBookingORow", "IDGRARTICLE")
        Call LMap("GRArticle", "BBookingRow", "IDGRARTICLE")
        Call LMap("GRArticle", "GUDocumentRow", "IDGRARTICLE")
        Call LMap("GRArticle", "GDDraftRow", "IDGRARTICLE")
        Call LMap("GRArticle", "CADocRow", "IDRECEIVERARTICLE")
        Call LMap("GRArticle", "CADocRow", "IDSENDERARTICLE")
        Call LMap("GRArticle", "CADocument", "IDGRARTICLE")
        Call LMap("GRArticle", "GRClassRow", "IDGRARTICLE")
        ' GRTax refers to GRArticle through IDTAXCLASS, a column named after neither type. The
        ' code files this row under GRArticle.
        Call LMap("GRArticle", "GRTax", "IDTAXCLASS")
        Call LMap("GRArticle", "GRArtCompletionRow", "IDGRARTICLE")
        ' DRStore is referenced under several names: IDDRSTORE, IDSENDERSTORE, IDRECEIVERSTORE,
        ' IDPRODSTORE and IDC_ and IDD_ pairs. DDStoreDRow, ERPersonSupplies and CADocRow each
        ' hold both a sender and a receiver column.
        Call LMap("DRStore", "MOCompletion", "IDDRSTORE")
        Call LMap("DRStore", "DRStockReserve", "IDDRSTORE")
        Call LMap("DRStore", "CADocRow", "IDRECEIVERSTORE")
        Call LMap("DRStore", "CADocRow", "IDSENDERSTORE")
        Call LMap("DRStore", "WRShiftRow", "IDDRSTORE")
        Call LMap("DRStore", "WRScheduleRecRow", "IDDRSTORE")
        Call LMap("DRStore", "WRScheduleDoc", "IDDRSTORE")
        Call LMap("DRStore", "WDocumentRow", "IDDRSTORE")
        Call LMap("DRStore", "WRPersonHoldback", "IDDRSTORE")
        Call LMap("DRStore", "WRPersonAccount", "IDDRSTORE")
        Call LMap("DRStore", "WRPerson", "IDDRSTORE")
        Call LMap("DRStore", "WRPayHoldback", "IDDRSTORE")
        Call LMap("DRStore", "WRPayAccount", "IDDRSTORE")
        Call LMap("DRStore", "DBalanceStore", "IDDRSTORE")
        Call LMap("DRStore", "DCurDRStockReserve", "IDDRSTORE")
        Call LMap("DRStore", "DDMovement", "IDSENDERSTORE")
        Call LMap("DRStore", "DDStoreDRow", "IDRECEIVERSTORE")
        Call LMap("DRStore", "DDStoreDRow", "IDSENDERSTORE")
        Call LMap("DRStore", "GDContractRow", "IDDRSTORE")
        Call LMap("DRStore", "GDContract", "IDDRSTORE")
        Call LMap("DRStore", "SDSupplyRow", "IDDRSTORE")
        Call LMap("DRStore", "SDOrderRow", "IDDRSTORE")
        Call LMap("DRStore", "SDInvoiceRow", "IDDRSTORE")
        ' PDOrder is referenced only through IDSENDERSTORE, while PDOrderRow holds both
        ' IDSENDERSTORE and IDDRSTORE. The row table and its document therefore do not share the
        ' same column set.
        Call LMap("DRStore", "PDOrder", "IDSENDERSTORE")
        Call LMap("DRStore", "PDOrderRow", "IDSENDERSTORE")
        Call LMap("DRStore", "PDOrderRow", "IDDRSTORE")
        Call LMap("DRStore", "PDInvoiceRow", "IDDRSTORE")
        Call LMap("DRStore", "DRPosition", "IDDRSTORE")
        Call LMap("DRStore", "ERPersonSupplies", "IDRECEIVERSTORE")
        Call LMap("DRStore", "ERPersonSupplies", "IDSENDERSTORE")
        Call LMap("DRStore", "VDVoucherRow", "IDDRSTORE")
        Call LMap("DRStore", "VDVoucherAddEntry", "IDC_DRSTORE")
        Call LMap("DRStore", "VDVoucherAddEntry", "IDD_DRSTORE")
        Call LMap("DRStore", "MRRouteArtRel", "IDDRSTORE")
        Call LMap("DRStore", "MOBOM", "IDDRSTORE")
        Call LMap("DRStore", "MOMaterial", "IDDRSTORE")
        Call LMap("DRStore", "MOOperation", "IDDRSTORE")
        Call LMap("DRStore", "MOOrder", "IDDRSTORE")
        Call LMap("DRStore", "MRBOMRow", "IDDRSTORE")
        Call LMap("DRStore", "MROperation", "IDDRSTORE")
        Call LMap("DRStore", "MOFillOrder", "IDDRSTORE")
        ' MOFillOrder holds IDDRSTORE and IDPRODSTORE, the same pattern as its IDGRARTICLE and
        ' IDPRODARTICLE pair under GRArticle.
        Call LMap("DRStore", "MOFillOrder", "IDPRODSTORE")
        Call LMap("DRStore", "BQClosingRelationRow", "IDDRSTORE")
        Call LMap("DRStore", "BQClosingRelation", "IDDRSTORE")
        Call LMap("DRStore", "BDBookingORow", "IDC_DRSTORE")
        Call LMap("DRStore", "BDBookingORow", "IDD_DRSTORE")
        Call LMap("DRStore", "BBookingRow", "IDC_DRSTORE")
        Call LMap("DRStore", "BBookingRow", "IDD_DRSTORE")
        Call LMap("DRStore", "GDocument", "IDDRSTORE")
        Call LMap("DRStore", "GUDocumentRow", "IDDRSTORE")
        Call LMap("DRStore", "GDDraftRow", "IDDRSTORE")
        Call LMap("DRStore", "GRArtCompletion", "IDDRSTORE")
        ' GRArticle is a referencing table here, through IDDRSTORE, while it is also the
        ' referenced type of its own large group. Each direction is a separate row under its own
        ' type.
        Call LMap("DRStore", "GRArticle", "IDDRSTORE")
        Call LMap("DRStore", "GRArtCompletionRow", "IDDRSTORE")
        ' IDCOL1FORMULA to IDCOL11FORMULA point to BQStatementRow from both FQDescCustomRow and
        ' FQDescRow, 22 rows in all.
        Call LMap("BQStatementRow", "FQDescCustomRow", "IDCOL11FORMULA")
        Call LMap("BQStatementRow", "FQDescCustomRow", "IDCOL10FORMULA")
        Call LMap("BQStatementRow", "FQDescCustomRow", "IDCOL9FORMULA")
        Call LMap("BQStatementRow", "FQDescCustomRow", "IDCOL8FORMULA")
        Call LMap("BQStatementRow", "FQDescCustomRow", "IDCOL7FORMULA")
        Call LMap("BQStatementRow", "FQDescCustomRow", "IDCOL6FORMULA")
        Call LMap("BQStatementRow", "FQDescCustomRow", "IDCOL5FORMULA")
        Call LMap("BQStatementRow", "FQDescCustomRow", "IDCOL4FORMULA")
        Call LMap("BQStatementRow", "FQDescCustomRow", "IDCOL3FORMULA")
        Call LMap("BQStatementRow", "FQDescCustomRow", "IDCOL2FORMULA")
        Call LMap("BQStatementRow", "FQDescCustomRow", "IDCOL1FORMULA")
        Call LMap("BQStatementRow", "FQDescRow", "IDCOL11FORMULA")
        Call LMap("BQStatementRow", "FQDescRow", "IDCOL10FORMULA")
        Call LMap("BQStatementRow", "FQDescRow", "IDCOL9FORMULA")
        Call LMap("BQStatementRow", "FQDescRow", "IDCOL8FORMULA")
        Call LMap("BQStatementRow", "FQDescRow", "IDCOL7FORMULA")
        Call LMap("BQStatementRow", "FQDescRow", "IDCOL6FORMULA")
        Call LMap("BQStatementRow", "FQDescRow", "IDCOL5FORMULA")
        Call LMap("BQStatementRow", "FQDescRow", "IDCOL4FORMULA")
        Call LMap("BQStatementRow", "FQDescRow", "IDCOL3FORMULA")
        Call LMap("BQStatementRow", "FQDescRow", "IDCOL2FORMULA")
        Call LMap("BQStatementRow", "FQDescRow", "IDCOL1FORMULA")
        ' BQStatement and BQList are referenced from SAFShortcut and GRReport, like the WQ types
        ' at the top of the list. BQList has seven rows, including IDPRODUCTIONLIST in
        ' BQClosingRelationRow.
        Call LMap("BQStatement", "SAFShortcut", "IDBQSTATEMENT")
        Call LMap("BQStatement", "FRDescription", "IDBQSTATEMENT")
        Call LMap("BQStatement", "GRReport", "IDBQSTATEMENT")
        Call LMap("BQStatement", "BQBudget", "IDBQSTATEMENT")
        Call LMap("BQList", "SAFShortcut", "IDBQLIST")
        Call LMap("BQList", "BQStatement", "IDBQLIST")
        Call LMap("BQList", "BQStatementRow", "IDBQLIST")
        Call LMap("BQList", "GRReport", "IDBQLIST")
        Call LMap("BQList", "BQClosingRelationRow", "IDBQLIST")
        Call LMap("BQList", "BQClosingRelationRow", "IDPRODUCTIONLIST")
        Call LMap("BQList", "BQBudget", "IDBQLIST")
        ' BTBooking has a single row, from BTBookingRow.
        Call LMap("BTBooking", "BTBookingRow", "IDBTBOOKING")
        ' Here the referencing table is BRPeriod and the referenced type is BRPeriodBeginning,
        ' reached through two columns.
        Call LMap("BRPeriodBeginning", "BRPeriod", "IDENDPERIOD")
        Call LMap("BRPeriodBeginning", "BRPeriod", "IDBEGINPERIOD")
        ' WQStatementRow references BRPeriod only through IDBRPERIOD. No IDPERIODn columns are
        ' listed for it, unlike BQStatementRow.
        Call LMap("BRPeriod", "BQStatementRow", "IDBRPERIOD")
        Call LMap("BRPeriod", "WQStatementRow", "IDBRPERIOD")
        ' BQStatementRow and BQStatement each refer to BRPeriod through IDPERIOD2 to IDPERIOD12
        ' and through IDBRPERIOD, one row per column.
        Call LMap("BRPeriod", "BQStatementRow", "IDPERIOD12")
        Call LMap("BRPeriod", "BQStatementRow", "IDPERIOD11")
        Call LMap("BRPeriod", "BQStatementRow", "IDPERIOD10")
        Call LMap("BRPeriod", "BQStatementRow", "IDPERIOD9")
        Call LMap("BRPeriod", "BQStatementRow", "IDPERIOD8")
        Call LMap("BRPeriod", "BQStatementRow", "IDPERIOD7")
        Call LMap("BRPeriod", "BQStatementRow", "IDPERIOD6")
        Call LMap("BRPeriod", "BQStatementRow", "IDPERIOD5")
        Call LMap("BRPeriod", "BQStatementRow", "IDPERIOD4")
        Call LMap("BRPeriod", "BQStatementRow", "IDPERIOD3")
        Call LMap("BRPeriod", "BQStatementRow", "IDPERIOD2")
        Call LMap("BRPeriod", "BQStatement", "IDPERIOD12")
        Call LMap("BRPeriod", "BQStatement", "IDPERIOD11")
        Call LMap("BRPeriod", "BQStatement", "IDPERIOD10")
        Call LMap("BRPeriod", "BQStatement", "IDPERIOD9")
        Call LMap("BRPeriod", "BQStatement", "IDPERIOD8")
        Call LMap("BRPeriod", "BQStatement", "IDPERIOD7")
        Call LMap("BRPeriod", "BQStatement", "IDPERIOD6")
        Call LMap("BRPeriod", "BQStatement", "IDPERIOD5")
        Call LMap("BRPeriod", "BQStatement", "IDPERIOD4")
        Call LMap("BRPeriod", "BQStatement", "IDPERIOD3")
        Call LMap("BRPeriod", "BQStatement", "IDPERIOD2")
        Call LMap("BRPeriod", "BQStatement", "IDBRPERIOD")
        ' BQClosingRelationRow references BRPeriod through IDBRPERIOD and IDPRODUCTIONPERIOD, just
        ' as it references BQList through IDBQLIST and IDPRODUCTIONLIST.
        Call LMap("BRPeriod", "BQClosingRelationRow", "IDBRPERIOD")
        Call LMap("BRPeriod", "BQClosingRelationRow", "IDPRODUCTIONPERIOD")
        ' In the BRAccount group, DDStoreDRow, CRCapitalAssets, GRArticle and GRCompany hold four
        ' BRAccount columns each. WDocumentRow, WRPersonHoldback and WRPayHoldback hold three
        ' each.
        Call LMap("BRAccount", "GDTax", "IDREALINCOMEACCOUNT")
        Call LMap("BRAccount", "GDTax", "IDREALEXPENSEACCOUNT")
        Call LMap("BRAccount", "GRArtCompletionRow", "IDBRACCOUNT")
        Call LMap("BRAccount", "GRArtCompletion", "IDBRACCOUNT")
        Call LMap("BRAccount", "GRDepartment", "IDBRACCOUNT")
        Call LMap("BRAccount", "GRTax", "IDTAXACCOUNT")
        Call LMap("BRAccount", "SDConsignmD", "IDREALINCOMEACCOUNT")
        Call LMap("BRAccount", "GDocument", "IDBRACCOUNT")
        Call LMap("BRAccount", "WRShiftRow", "IDBRACCOUNT")
        Call LMap("BRAccount", "WRScheduleRecRow", "IDBRACCOUNT")
        Call LMap("BRAccount", "WRScheduleDoc", "IDBRACCOUNT")
        Call LMap("BRAccount", "WDocumentRow", "IDBRACCOUNT")
        Call LMap("BRAccount", "WDocumentRow", "IDEXPENSEACCOUNT")
        Call LMap("BRAccount", "WDocumentRow", "IDINTERIMACCOUNT")
        Call LMap("BRAccount", "WDocument", "IDINTERIMACCOUNT")
        Call LMap("BRAccount", "WDocument", "IDEXPENSEACCOUNT")
        Call LMap("BRAccount", "WRPersonHoldback", "IDINTERIMACCOUNT")
        Call LMap("BRAccount", "WRPersonHoldback", "IDBRACCOUNT")
        Call LMap("BRAccount", "WRPersonHoldback", "IDEXPENSEACCOUNT")
        Call LMap("BRAccount", "WRPersonAccount", "IDEXPENSEACCOUNT")
        Call LMap("BRAccount", "WRPersonAccount", "IDBRACCOUNT")
        Call LMap("BRAccount", "WRPerson", "IDEXPENSEACCOUNT")
        Call LMap("BRAccount", "WRPayHoldback", "IDBRACCOUNT")
        Call LMap("BRAccount", "WRPayHoldback", "IDINTERIMACCOUNT")
        Call LMap("BRAccount", "WRPayHoldback", "IDEXPENSEACCOUNT")
        Call LMap("BRAccount", "WRPayAccount", "IDBRACCOUNT")
        Call LMap("BRAccount", "WRPayAccount", "IDEXPENSEACCOUNT")
        ' PDReceiptD and SDConsignmD reference BRAccount through IDPURCHASEACCOUNT,
        ' IDREALINCOMEACCOUNT and IDDEBTACCOUNT. IDPURCHASEACCOUNT and IDDEBTACCOUNT reappear on
        ' GRCompany at the end of the list.
        Call LMap("BRAccount", "PDReceiptD", "IDPURCHASEACCOUNT")
        Call LMap("BRAccount", "SDConsignmD", "IDDEBTACCOUNT")
        Call LMap("BRAccount", "DDStoreDRow", "IDBRACCOUNT")
        Call LMap("BRAccount", "DDStoreDRow", "IDEXPENSEACCOUNT")
        Call LMap("BRAccount", "DDStoreDRow", "IDREALEXPENSEACCOUNT")
        Call LMap("BRAccount", "DDStoreDRow", "IDREALINCOMEACCOUNT")
        Call LMap("BRAccount", "GDContractRow", "IDBRACCOUNT")
        Call LMap("BRAccount", "GDContract", "IDBRACCOUNT")
        Call LMap("BRAccount", "SDSupplyRow", "IDBRACCOUNT")
        Call LMap("BRAccount", "SDOrderRow", "IDBRACCOUNT")
        Call LMap("BRAccount", "SDInvoiceRow", "IDBRACCOUNT")
        Call LMap("BRAccount", "PDOrderRow", "IDBRACCOUNT")
        Call LMap("BRAccount", "PDInvoiceRow", "IDBRACCOUNT")
        Call LMap("BRAccount", "VDVoucherRow", "IDAPPROXDIFFACCOUNT")
        Call LMap("BRAccount", "VDVoucherRow", "IDRATEDIFFACCOUNT")
        Call LMap("BRAccount", "VDVoucherRow", "IDBRACCOUNT")
        ' VDVoucherAddEntry, BDBookingORow and BBookingRow each hold IDC_ACCOUNT and IDD_ACCOUNT.
        ' BRAccInf holds the same pair but is filed under SAFOptionList.
        Call LMap("BRAccount", "VDVoucherAddEntry", "IDC_ACCOUNT")
        Call LMap("BRAccount", "VDVoucherAddEntry", "IDD_ACCOUNT")
        Call LMap("BRAccount", "VRCashDesk", "IDBRACCOUNT")
        Call LMap("BRAccount", "BQClosingRelationRow", "IDBRACCOUNT")
        Call LMap("BRAccount", "BQClosingRelation", "IDBRACCOUNT")
        Call LMap("BRAccount", "BDBookingORow", "IDC_ACCOUNT")
        Call LMap("BRAccount", "BDBookingORow", "IDD_ACCOUNT")
        Call LMap("BRAccount", "BBookingRow", "IDC_ACCOUNT")
        Call LMap("BRAccount", "BBookingRow", "IDD_ACCOUNT")
        Call LMap("BRAccount", "GUDocumentRow", "IDBRACCOUNT")
        Call LMap("BRAccount", "GDDraftRow", "IDBRACCOUNT")
        Call LMap("BRAccount", "CRCapitalAssets", "IDEXPENSEACCOUNT")
        Call LMap("BRAccount", "CRCapitalAssets", "IDAMORTACCOUNT")
        Call LMap("BRAccount", "CRCapitalAssets", "IDASSETSACCOUNT")
        Call LMap("BRAccount", "CRCapitalAssets", "IDREALEXPENSEACCOUNT")
        Call LMap("BRAccount", "CADocRow", "IDSENDERACCOUNT")
        Call LMap("BRAccount", "CADocRow", "IDBRACCOUNT")
        Call LMap("BRAccount", "GRArticle", "IDREALEXPENSEACCOUNT")
        Call LMap("BRAccount", "GRArticle", "IDREALACCOUNT")
        Call LMap("BRAccount", "GRArticle", "IDSTOREACCOUNT")
        Call LMap("BRAccount", "GRArticle", "IDEXPENSEACCOUNT")
        Call LMap("BRAccount", "GRBankAccount", "IDBRACCOUNT")
        Call LMap("BRAccount", "GRCompany", "IDSADVANCEACCOUNT")
        Call LMap("BRAccount", "GRCompany", "IDPADVANCEACCOUNT")
        Call LMap("BRAccount", "GRCompany", "IDPURCHASEACCOUNT")
        ' This is the 1179th call. Adding or removing calls changes that total and, with it, the
        ' number and place of the progress messages in LMap.
        Call LMap("BRAccount", "GRCompany", "IDDEBTACCOUNT")

    End Sub

    ''' <summary>
    ''' Rebuilds the SAFCheckDelete table from scratch: delete every row, optionally start progress
    ''' reporting, write the fixed list, then close progress. params must not be Nothing; Execute
    ''' supplies a set when the caller passes none.
    ''' </summary>
    Private Function UpdateCheckDeleteList(ByRef params As ISAFParams) As Object

        ' Every row is deleted before the rebuild, so each run leaves exactly the rows written by
        ' the LMap calls instead of adding to the previous set. Nothing after this line restores
        ' the deleted rows if GenCheckDeleteList stops part-way. The delete runs before the
        ' callback is read, so no Start message precedes it.
        mSAFConnect.ExecuteSQL("delete from SAFCheckDelete", 0)
        ' When the key is absent, no Start message is sent. If mCB survives from an earlier call,
        ' LMap still sends Info messages and this method still sends End, so such a run reports an
        ' End without a Start.
        If params.Exists("Callback") Then
            ' mCB is replaced only when the caller passes a callback. If none is passed, mCB keeps
            ' any callback set by an earlier call on this instance, and that older callback still
            ' gets the start, progress and end messages of this run.
            mCB = SAFServFunctions.ParamsValue(params, "CallBack")
            ' The same message text is used for the Start, Info and End messages.
            mCB.Notify(1, enuSAFNotifies.SAFNotify_Start, _
                       "Tabeli seoste kontrolli nimekiri...", 30)
        End If
        ' Between Start and End, LMap sends an Info message every 100 rows, 12 of them on a first
        ' run of a new instance.
        GenCheckDeleteList()
        ' The test is on mCB, not on whether this call passed a callback, so the same condition
        ' governs the Info messages in LMap and the End message here.
        If Not mCB Is Nothing Then
            ' End is sent only when a callback is set. If an error leaves GenCheckDeleteList, this
            ' line is not reached and the Start message has no matching End.
            mCB.Notify(1, enuSAFNotifies.SAFNotify_End, _
                       "Tabeli seoste kontrolli nimekiri...", 30)
        End If
        ' The result is True whenever the method reaches this line, whatever the delete and the
        ' inserts did. Nothing here looks at what ExecuteSQL gives back.
        UpdateCheckDeleteList = True

    End Function

    ''' <summary>
    ''' Entry point for commands. Only UpdateCheckDeleteList is handled here; all other names are
    ''' passed through to mData.
    ''' </summary>
    Private Function ISAFObject_Execute(ByVal name As String, _
                     Optional ByRef params As SAFParamsTypeLib.ISAFParams = Nothing, _
                     Optional pID As Integer = 0) As Object Implements ISAFObject.Execute

        ' params is ByRef, so a set created here is handed back to the caller's variable. The ID
        ' value is stored only for a nonzero pID; 0 stands for no ID. mSAFConnect must already be
        ' set, or this line fails before any command runs.
        If params Is Nothing Then
            ' The new set comes from the connection's Parent, the same source the
            ' SAFOA_ClusterSettings getter uses for its params set.
            params = mSAFConnect.Parent.newISAFParams
            ' For example, Execute("X", Nothing, 7) creates a set holding 7 under ID, while
            ' Execute("X", Nothing, 0) creates an empty set. A params object the caller passes in
            ' is never changed here, whatever pID is.
            If pID <> 0 Then
                ' The value is stored under the key pair "ID" and "1", the same two-part form that
                ' the index entry in SAFOA_ClusterSettings uses. UpdateCheckDeleteList never reads
                ' this entry.
                SAFServFunctions.ParamsValue(params, "ID", "1") = pID
            End If
        End If

        ' Option Compare Text makes this Select Case ignore letter case, so
        ' "updatecheckdeletelist" also starts the rebuild. Every other name goes to mData.Execute
        ' with the same params, including a set created above.
        Select Case name
            ' The branch is chosen by name alone; neither params nor pID affects which path runs.
            Case "UpdateCheckDeleteList"
                ' pID plays no part in the rebuild. Of the params set, only the Callback entry is
                ' read.
                ISAFObject_Execute = UpdateCheckDeleteList(params)
            ' pID is not passed on, because mData.Execute always receives 0. An ID therefore
            ' reaches mData only through params, and only when params was created in this method.
            Case Else
                ' Commands other than the rebuild receive the same params object, including one
                ' created above when the caller passed none.
                ISAFObject_Execute = _
                mData.Execute(name, params, 0)
        End Select

    End Function

    ''' <summary>
    ''' Defines the five fields of the SAFCheckDelete table on mData and the query that reads it.
    ''' The string field names must stay equal to the column names the insert in LMap writes.
    ''' </summary>
    Private Sub InitFields()

        ' One variable serves all five fields. Each block assigns a .newField result to fld, sets
        ' its properties and passes it to .Add before the next assignment.
        Dim fld As ISAFField
        ' Reading mData.Fields needs mData, which the SAFConnect setter creates just before it
        ' calls this method. That setter is the only caller.
        With mData.Fields
            ' Any fields already on mData are dropped before the five below are added, so the
            ' layout never carries older fields.
            .Clear()

            ' The field names here are in upper case, while LMap names its columns SAFType,
            ' TableName and LinkName in mixed case. Whether they match depends on how the database
            ' compares column names.
            fld = .newField
            With fld
                .Name = "ID"
                .FType = SAFDataType.SAFTypeNumber
                ' Hidden is set only on ID; the three name columns are marked system and no-edit
                ' instead.
                .Attributes(ISAFFieldAttributeEnum.SAFFAhidden) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFAnoNull) = True
                ' ID is hidden, may not be null and is the primary key, matching "Primary" and
                ' "Clustered" in SAFOA_ClusterSettings.
                .IndexType = IndexTypeEnum.IndexPrimary
            End With
            .Add(fld)

            fld = .newField
            With fld
                ' SYS_FLAGS is required, but it has no index and no hidden, system or no-edit
                ' attribute.
                .Name = "SYS_FLAGS"
                .FType = SAFDataType.SAFTypeLong
                .Attributes(ISAFFieldAttributeEnum.SAFFAnoNull) = True
            End With
            .Add(fld)

            fld = .newField
            With fld
                .Name = "LINKNAME"
                .FType = SAFDataType.SAFTypeString
                ' 127 characters is the limit for each of the three name columns. The longest name
                ' written by GenCheckDeleteList is 21 characters.
                .Size = 127
                ' The system and no-edit attributes are set the same way on all three name
                ' columns. In this class, only the rebuild's direct SQL writes to them.
                .Attributes(ISAFFieldAttributeEnum.SAFFAsystem) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFAnoEdit) = True
            End With
            .Add(fld)

            fld = .newField
            With fld
                ' SAFTYPE receives LMap's first argument, the referenced type, which is the value
                ' grouped by the order of calls in GenCheckDeleteList.
                .Name = "SAFTYPE"
                .FType = SAFDataType.SAFTypeString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFAsystem) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFAnoEdit) = True
                ' SAFTYPE is the only indexed name column. The same index appears as
                ' I_SAFCheckDelete_SAFTYPE in SAFOA_ClusterSettings.
                .IndexType = IndexTypeEnum.IndexSecondary
            End With
            .Add(fld)

            fld = .newField
            With fld
                ' TABLENAME receives LMap's second argument and LINKNAME its third.
                .Name = "TABLENAME"
                .FType = SAFDataType.SAFTypeString
                .Size = 127
                .Attributes(ISAFFieldAttributeEnum.SAFFAsystem) = True
                .Attributes(ISAFFieldAttributeEnum.SAFFAnoEdit) = True
            End With
            .Add(fld)
            ' The query reads the whole table, the same one UpdateCheckDeleteList empties and
            ' refills.
            mData.Query = "SELECT * FROM SAFCHECKDELETE"

        End With

    End Sub

#Region " ISAFObject Members "

    ''' <summary>
    ''' The getter returns a constant and never touches mData, so it answers even before SAFConnect
    ''' is set.
    ''' </summary>
    Private ReadOnly Property ISAFObject_SAFType() As String Implements ISAFObject.SAFType
        Get
            ' The type name is the same as the class name and the table the direct SQL writes to.
            ISAFObject_SAFType = "SAFCheckDelete"
        End Get
    End Property

    ''' <summary>
    ''' Init returns mData.Init unchanged and does not rerun InitFields; the field layout comes only
    ''' from the SAFConnect setter.
    ''' </summary>
    Private Function ISAFObject_Init() As Boolean Implements ISAFObject.Init
        ' Init, like every forwarder below, fails with a null reference if SAFConnect has not been
        ' set, because mData does not exist until then.
        ISAFObject_Init = mData.Init
    End Function

    ''' <summary>
    ''' Rows that mData keeps in SAFCheckDelete, however they were added, are removed by the next
    ''' rebuild's delete, which clears the whole table.
    ''' </summary>
    Private Function ISAFObject_AddNew() As Boolean Implements ISAFObject.AddNew
        ISAFObject_AddNew = mData.AddNew()
    End Function

    Private Function ISAFObject_Update() As Boolean Implements ISAFObject.Update
        ISAFObject_Update = mData.Update()
    End Function

    Private Function ISAFObject_CancelUpdate() As Boolean Implements ISAFObject.CancelUpdate
        ISAFObject_CancelUpdate = mData.CancelUpdate()
    End Function

    Private Function ISAFObject_Delete() As Boolean Implements ISAFObject.Delete
        ISAFObject_Delete = mData.Delete()
    End Function

    ''' <summary>
    ''' off and start go to mData unchanged, and start defaults to Nothing here as it does in the
    ''' forwarded call.
    ''' </summary>
    Private Function ISAFObject_Move(ByVal off As Integer, Optional ByVal start As Object = Nothing) As Boolean Implements ISAFObject.Move
        ISAFObject_Move = mData.Move(off, start)
    End Function

    ''' <summary>
    ''' FirstRec, LastRec, PrevRec and NextRec return mData's result. The record position lives in
    ''' mData, and this wrapper keeps no position of its own.
    ''' </summary>
    Private Function ISAFObject_FirstRec() As Boolean Implements ISAFObject.FirstRec
        ISAFObject_FirstRec = mData.FirstRec
    End Function

    Private Function ISAFObject_LastRec() As Boolean Implements ISAFObject.LastRec
        ISAFObject_LastRec = mData.LastRec
    End Function

    Private Function ISAFObject_PrevRec() As Boolean Implements ISAFObject.PrevRec
        ISAFObject_PrevRec = mData.PrevRec
    End Function

    Private Function ISAFObject_NextRec() As Boolean Implements ISAFObject.NextRec
        ISAFObject_NextRec = mData.NextRec
    End Function

    ''' <summary>
    ''' The value is whatever mData reports. It is not derived from the number of LMap calls.
    ''' </summary>
    Private ReadOnly Property ISAFObject_Count() As Integer Implements ISAFObject.Count
        Get
            ISAFObject_Count = mData.Count
        End Get
    End Property

    ''' <summary>
    ''' The rebuild writes with ExecuteSQL on mSAFConnect and never calls into mData, so this class
    ''' does nothing to refresh what mData has already read. Requery is the forwarder that asks
    ''' mData to read the table again.
    ''' </summary>
    Private Function ISAFObject_Requery(Optional ByVal memberQuery As Boolean = True, _
                                        Optional ByVal deep As Boolean = False, _
                                        Optional ByVal localQuery As Boolean = False) As Boolean _
                                         Implements ISAFObject.Requery
        ISAFObject_Requery = mData.Requery(memberQuery, deep, localQuery)

    End Function

    ''' <summary>
    ''' vFind and direction go to mData as given; the default direction is SAFFindFirst.
    ''' </summary>
    Private Function ISAFObject_Find(ByVal vFind As String, _
                            Optional ByVal direction As SAFFindDirectionEnum = SAFFindDirectionEnum.SAFFindFirst) As Boolean Implements ISAFObject.Find
        ISAFObject_Find = mData.Find(vFind, direction)

    End Function

    ''' <summary>
    ''' mData applies the new structure alone. InitFields is not called again, so a later SAFConnect
    ''' assignment does not restore the five fields.
    ''' </summary>
    Private Function ISAFObject_ChangeStructure(ByVal newFields As ISAFFields) As Boolean Implements ISAFObject.ChangeStructure
        ISAFObject_ChangeStructure = mData.ChangeStructure(newFields)
    End Function

    Private ReadOnly Property ISAFObject_LinkProperty() As ISAFProperty Implements ISAFObject.LinkProperty
        Get
            ISAFObject_LinkProperty = mData.LinkProperty
        End Get
    End Property

    ''' <summary>
    ''' The defaults of -1 rows, no start, no field list and bookmarks included are passed to mData,
    ''' which gives them their meaning.
    ''' </summary>
    Private Function ISAFObject_GetRows(Optional ByVal rows As Integer = -1, Optional ByVal start As Object = Nothing, Optional ByVal fields As Object = Nothing, Optional ByVal includeBookmarks As Boolean = True) As Object Implements ISAFObject.GetRows
        ISAFObject_GetRows = mData.GetRows(rows, start, fields, includeBookmarks)
    End Function

    ''' <summary>
    ''' The getter returns whatever mData.Fields returns, the same property through which InitFields
    ''' built the five fields.
    ''' </summary>
    Private ReadOnly Property ISAFObject_Fields() As ISAFFields Implements ISAFObject.Fields
        Get
            ISAFObject_Fields = mData.Fields
        End Get
    End Property

    Private Property ISAFObject_Field(ByVal pIndex As String) As Object Implements ISAFObject.Field
        Get
            ' Reads are never split at dots; a dotted pIndex goes to mData exactly as given.
            ISAFObject_Field = mData.Field(pIndex)
        End Get
        Set(ByVal value As Object)
            ' A reference value other than a string goes straight to mData under the full pIndex,
            ' dots included, and is never split. Strings and value types take the other branch,
            ' where a dotted name is routed to a linked object.
            If IsReference(value) AndAlso Not TypeOf (value) Is String Then
                mData.Field(pIndex) = value
            Else
                    ' Only the first dot splits the name. For "IDX.NAME" pos is 4, the object in
                    ' field "IDX" is read from mData and its field "NAME" is set. For "A.B.C" the
                    ' object in field "A" receives the name "B.C", dots included. A name that
                    ' starts with a dot reads the field whose name is the empty string.
                    If InStr(1, pIndex, ".") > 0 Then
                        ' SAFOA_LetFieldByPath is set on mData each time a dotted name is written and is
                        ' not cleared anywhere in this class.
                        mData.Attributes(ISAFObjectAttributeEnum.SAFOA_LetFieldByPath) = True
                        ' InStr is 1-based, so pos is the dot's position counted from 1, and pos -
                        ' 1 is the length of the name before it.
                        Dim pos As Integer = InStr(1, pIndex, ".")
                        Dim tmpOBJ As SAFTypeLibNET.ISAFObject
                        ' The field read here must hold an ISAFObject. If it holds Nothing, the
                        ' next line fails; if it holds another type, this assignment fails.
                        tmpOBJ = mData.Field(Microsoft.VisualBasic.Left(pIndex, pos - 1))
                        ' A trailing dot leaves an empty name. For "IDX.", Mid from position 5
                        ' gives the empty string, so the field with the empty name is written on
                        ' the linked object.
                        tmpOBJ.Field(Mid(pIndex, pos + 1)) = value
                    Else
                        ' Without a dot, the write is the same as in the reference branch: the
                        ' value goes to mData under pIndex, and SAFOA_LetFieldByPath is left
                        ' unchanged.
                        mData.Field(pIndex) = value
                    End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Order, Filter and Query are forwarded both ways with no local copy, so the value read back
    ''' is whatever mData holds after the write.
    ''' </summary>
    Private Property ISAFObject_Order() As String Implements ISAFObject.Order
        Get
            ISAFObject_Order = mData.Order
        End Get
        Set(ByVal value As String)
            mData.Order = value
        End Set
    End Property

    Private Property ISAFObject_Filter() As String Implements ISAFObject.Filter
        Get
            ISAFObject_Filter = mData.Filter
        End Get
        Set(ByVal value As String)
            mData.Filter = value
        End Set
    End Property

    ''' <summary>
    ''' Setting Query replaces the SELECT that InitFields assigned, and nothing in this class puts
    ''' the original back.
    ''' </summary>
    Private Property ISAFObject_Query() As String Implements ISAFObject.Query
        Get
            ISAFObject_Query = mData.Query
        End Get
        Set(ByVal value As String)
            mData.Query = value
        End Set
    End Property

    ''' <summary>
    ''' BOF and EOF come from mData. IsValid reads the same EOF after a successful check.
    ''' </summary>
    Private ReadOnly Property ISAFObject_BOF() As Boolean Implements ISAFObject.BOF
        Get
            ISAFObject_BOF = mData.BOF
        End Get
    End Property

    Private ReadOnly Property ISAFObject_EOF() As Boolean Implements ISAFObject.EOF
        Get
            ISAFObject_EOF = mData.EOF
        End Get
    End Property

    ''' <summary>
    ''' Reports mData's validity. On failure it also stores mData's error text so that SAFErrorDescription
    ''' can return it later.
    ''' </summary>
    Private ReadOnly Property ISAFObject_IsValid() As Boolean Implements ISAFObject.IsValid
        Get
            Dim res As Boolean
            ' mData.IsValid is read once, and its result is kept in res for the branches that
            ' follow.
            res = mData.IsValid
            If Not res Then
                ' The error text is copied from mData only when the check fails. A later
                ' successful check leaves it in place, so SAFErrorDescription can report the text of an
                ' older failure. Before the first failure it is the empty string.
                mErrorDescription = mData.Attributes(ISAFObjectAttributeEnum.SAFErrorDescription)
                Return False
            End If
            ' At this point res is True, so both branches return True. The EOF read happens on
            ' each successful check but does not change the result.
            If mData.EOF Then
                Return True
            Else
                Return res
            End If
        End Get
    End Property

    ''' <summary>
    ''' Bookmark values pass to and from mData without inspection.
    ''' </summary>
    Private Property ISAFObject_Bookmark() As Object Implements ISAFObject.Bookmark
        Get
            ISAFObject_Bookmark = mData.Bookmark
        End Get
        Set(ByVal value As Object)
            mData.Bookmark = value
        End Set
    End Property

    ''' <summary>
    ''' A few attributes are answered here; every other index is passed through to mData.
    ''' </summary>
    Private Property ISAFObject_Attributes(ByVal index As ISAFObjectAttributeEnum) As Object Implements ISAFObject.Attributes
        Get
            ' Four indexes are answered locally, and every other index is forwarded to mData.
            Select Case index
                ' This description has to agree with InitFields. ID is both the clustered and the
                ' primary key there, and the secondary index named I_SAFCheckDelete_SAFTYPE covers
                ' SAFTYPE, the field InitFields marks IndexSecondary. Renaming either field means
                ' changing both places. A new params set is built on every read.
                Case ISAFObjectAttributeEnum.SAFOA_ClusterSettings
                    Dim params As ISAFParams
                    ' The set is built from the connection's Parent, so reading this attribute
                    ' before SAFConnect is set fails. The constant answers for SAFOAedit,
                    ' SAFOAdelete and SAFOAhidden do not have this requirement.
                    params = mSAFConnect.Parent.newISAFParams
                    ParamsValue(params, "Clustered") = "ID"
                    ParamsValue(params, "Primary") = "ID"
                    ' The index entry is stored under a pair of keys, the index name and Field_1,
                    ' and maps to the field name SAFTYPE. Clustered and Primary each use a single
                    ' key.
                    ParamsValue(params, "I_SAFCheckDelete_SAFTYPE", _
                                "Field_1") = "SAFTYPE"
                    ' Each read builds a new set, so changes a caller makes to the returned object
                    ' never reach the next read.
                    ISAFObject_Attributes = params
                Case ISAFObjectAttributeEnum.SAFErrorDescription
                    ' The getter returns the text that IsValid saved, not mData's current
                    ' SAFErrorDescription attribute, so the value changes only when IsValid fails.
                    ISAFObject_Attributes = mErrorDescription
                ' SAFOAedit, SAFOAdelete and SAFOAhidden are fixed answers and never consult
                ' mData. AddNew, Update and Delete still forward to mData without looking at them.
                Case ISAFObjectAttributeEnum.SAFOAedit
                    ISAFObject_Attributes = False
                Case ISAFObjectAttributeEnum.SAFOAdelete
                    ISAFObject_Attributes = False
                Case ISAFObjectAttributeEnum.SAFOAhidden
                    ISAFObject_Attributes = True
                Case Else
                    ' Every other index is read from mData, including SAFOA_LetFieldByPath, which
                    ' the Field setter sets.
                    ISAFObject_Attributes = mData.Attributes(index)
            End Select
        End Get
        Set(ByVal value As Object)
                ' Both branches make the same assignment, so strings, value types and objects all
                ' reach mData.Attributes unchanged. Unlike the Field setter, there is no handling
                ' of dotted names here.
                If IsReference(value) AndAlso Not TypeOf (value) Is String Then
                    mData.Attributes(index) = value
                Else
                    mData.Attributes(index) = value
                End If
        End Set
    End Property

    Private Property ISAFObject_Tag() As Object Implements ISAFObject.Tag
        Get
            ' Tag is held by mData, and the wrapper stores no tag of its own.
            ISAFObject_Tag = mData.Tag
        End Get
        Set(ByVal value As Object)
            mData.Tag = value
        End Set
    End Property

    ''' <summary>
    ''' Setting the connection also creates and lays out mData on first use, so this is the setter
    ''' that makes the object usable.
    ''' </summary>
    Private Property ISAFObject_SAFConnect() As ISAFConnect Implements ISAFObject.SAFConnect
        Get
            ' The getter returns the most recently assigned connection, which after a second
            ' assignment is not the one mData was created with.
            ISAFObject_SAFConnect = mSAFConnect
        End Get
        Set(ByVal value As ISAFConnect)
            ' mData is created only on the first assignment. Later assignments change mSAFConnect,
            ' which the direct SQL and new params sets use, but mData keeps the connection it was
            ' given first. The first value must not be Nothing, since GetISAFObjectImpl is called
            ' on it. Every other member uses mData or mSAFConnect without a check, so this
            ' property has to be set before Init, Execute or any forwarder is used.
            mSAFConnect = value
            If mData Is Nothing Then
                ' InitFields runs only here, so the field layout is defined once per instance.
                ' mData gets its parent and connection before InitFields fills its fields.
                mData = mSAFConnect.GetISAFObjectImpl
                ' mData's parent is this wrapper object, not the mParent value held by the Parent
                ' property.
                mData.Parent = Me
                ' mData receives the value just assigned, so after the first assignment the
                ' wrapper and mData share one connection.
                mData.SAFConnect = mSAFConnect
                ' If InitFields throws, mData is already assigned. The next SAFConnect assignment
                ' then skips this block, so InitFields never runs again on this instance.
                InitFields()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Parent stores and returns mParent only, and setting it does not change mData's own parent.
    ''' </summary>
    Private Property ISAFObject_Parent() As ISAFObject Implements ISAFObject.Parent
        Get
            ISAFObject_Parent = mParent
        End Get
        Set(ByVal value As ISAFObject)
            mParent = value
        End Set
    End Property

#End Region

End Class
