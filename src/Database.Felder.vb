Option Strict Off
Option Explicit On

Imports QTMEXC10
Partial Public Class Database
    '****************************************************************************
    '*  QS-Daten                                                                *
    '****************************************************************************
    Public Shared strCONPWD As String
    Public Shared strABC As String
    ''' <summary>
    ''' LocalConnection is Shared and built when the class is first used, so every Database instance
    ''' works on the same OleDbConnection object. Open, Close and ConnectionString changes made
    ''' through one instance are seen by all. It is created without a connection string, so one must
    ''' be assigned before Open. Calling Open while it is already open throws
    ''' InvalidOperationException.
    ''' </summary>
    Public Shared LocalConnection As New OleDb.OleDbConnection
    ''' <summary>
    ''' Dim at class level declares a Private instance field. strCFGPATH and strZTWERT are reachable
    ''' only from members of Database, which includes its other partial files, and they start as
    ''' Nothing.
    ''' </summary>
    Dim strCFGPATH As String
    '****************************************************************************
    '*  MES-Daten                                                               *
    '****************************************************************************
    '** Tabellenfelder **

    '****************************************************************************
    '*  CAPT-Daten                                                              *
    '****************************************************************************

    '** Tabellenfelder **

    '****************************************************************************
    '*  LAND-Daten                                                              *
    '****************************************************************************
    Public CountryRow As DataRow

    '** Tabellenfelder **
    Public tLDLAND As String            'Länderkürzel
    Public CountryCode As String        'Kurzbez.
    ''' <summary>
    ''' CountrySequence is Long, while PasswordSequence further down is Integer. Moving a
    ''' sequence value between the two is a narrowing conversion.
    ''' </summary>
    Public CountrySequence As Long      'LfdNr.

    '****************************************************************************
    '*  BLAND-Daten                                                             *
    '****************************************************************************
    ''' <summary>
    ''' StateRow is the row field of the Bundesland set, even though its name differs from
    ''' BundeslandCommand, BundeslandAdapter and BundeslandTable.
    ''' </summary>
    Public StateRow As DataRow

    '** Tabellenfelder **
    Public StateCode As String          'Kurzbez.
    Public tBLBEZ As String             'Bezeichnung

    '****************************************************************************
    '*  MEN-Daten                                                              *
    '****************************************************************************
    Public MenuRow As DataRow

    '** Tabellenfelder **
    Public tMENNR As Integer
    ''' <summary>
    ''' tMENNR is an Integer and tMENOBJ a String. Matching tMENOBJ against the Long ObjectNumber
    ''' needs a conversion, which throws InvalidCastException on non-numeric text.
    ''' </summary>
    Public tMENLNG As String
    Public tMENPKT As String
    Public tMENTXT As String
    Public tMENOBJ As String

    '****************************************************************************
    '*  OBJ-Daten                                                           *
    '****************************************************************************
    '** Tabellenfelder **
    Public ObjectRow As DataRow

    ''' <summary>
    ''' ObjectNumber is Long, the same type as CaptionObject and SettingObjectNumber, so these can
    ''' be compared with each other without conversion.
    ''' </summary>
    Public ObjectNumber As Long     'Objekt Nr.
    Public tOBJLANG As String       'Sprache
    Public ObjectDescription As String  'Objekt

    '****************************************************************************
    '*  PAR-Daten                                                           *
    '****************************************************************************
    Private _parameterRow As DataRow

    Public ParameterSequence As Long
    Public tPALIZENZ As String
    Public tPASUNR As String
    Public tPAKENNWORT As String
    Public tPAFTPADR As String
    Public tPAFTPUSR As String
    Public tPAFTPPWD As String
    Public tPAFTPSTO As String
    Public tPANWO As String
    ''' <summary>
    ''' tPADAINT is Integer and defaults to 0. Code that uses it as a divisor or loop count sees 0
    ''' until the parameters are loaded.
    ''' </summary>
    Public tPADAINT As Integer
    Public tPASPRACHE As String
    Public ParameterSmtpServer As String
    Public ParameterSmtpUser As String
    Public ParameterSmtpPassword As String
    ''' <summary>
    ''' ParameterSmtpSsl defaults to False. A freshly created instance therefore reports no SSL
    ''' until the parameter record has been copied in.
    ''' </summary>
    Public ParameterSmtpSsl As Boolean
    ''' <summary>
    ''' tPAMANDANT and tPASTANDORT are Long, while the matching Mandant and Standort fields of most
    ''' other areas (tMANR, tBKSTORT, tAMSTORT) are String. Comparing across them converts the
    ''' string, which throws InvalidCastException on non-numeric text.
    ''' </summary>
    Public tPAMANDANT As Long
    Public tPASTANDORT As Long
    Public tPAPERSNR As String

    '****************************************************************************
    '*  Bediener-Daten                                                          *
    '****************************************************************************
    Private _bookingRow As DataRow

    '** Tabellenfelder **
    Public BookingSequence As Long         'LfdNr.
    ''' <summary>
    ''' tBKDATUM is a Long rather than a Date, so any date arithmetic on it is plain integer
    ''' arithmetic. Copying it into an Integer date field such as tPMDATUM or tPKDATUM narrows, and
    ''' with the default overflow checking that throws OverflowException above 2,147,483,647.
    ''' </summary>
    Public tBKDATUM As Long
    Public BookingPersonId As Long          'Personal_ID
    Public BookingClientNumber As String        'Mandant
    Public tBKSTORT As String       'Standort
    Public BookingKey As Long           'Key
    Public BookingCostCenter As String        'Kostenstelle
    Public tBKAUFTRAG As String     'Auftrag
    Public BookingShiftNumber As Integer        'Schichtnr.
    ''' <summary>
    ''' BookingWeeklyHours is a Double, so it holds fractional values such as 38.5. Copying it into
    ''' an Integer rounds half to even, so 38.5 becomes 38 and 39.5 becomes 40.
    ''' </summary>
    Public BookingWeeklyHours As Double        'Wo.Anz.
    Public tBKKERNANF As Integer    'Kern von
    Public tBKKERNEND As Integer    'Kern bis
    Public BookingShiftStart As Integer       'Schicht von
    Public tBKSEND As Integer       'Schicht bis
    Public tBKKARANF As Integer       'Schicht von
    Public tBKKAREND As Integer       'Schicht bis
    ''' <summary>
    ''' Here a single BookingPeriodType serves all three break periods. BookingCalendar and
    ''' TimeModelSchedule, by contrast, carry a separate type field for each of their three periods,
    ''' so copying between them needs a choice of which type to use.
    ''' </summary>
    Public BookingPeriodType As Integer       'Pausentyp
    Public BookingPeriod1Start As Integer      'P1 von
    Public tBKP1END As Integer      'P1 bis
    Public BookingPeriod1Total As Integer      'P1 Gesamt
    Public BookingPeriod2Start As Integer      'P2 von
    Public tBKP2END As Integer      'P2 bis
    Public BookingPeriod2Total As Integer      'P2 Gesamt
    Public BookingPeriod3Start As Integer      'P3 von
    Public tBKP3END As Integer       'P3 bis
    Public BookingPeriod3Total As Integer      'P3 Gesamt
    Public BookingAdditional1 As Integer       'ZUS_1
    Public BookingAdditionalType1 As Integer    'ZUS_1_TYP
    Public tBKWOTAG As Integer      'Wochentage
    Public BookingAdditional2 As Integer       'ZUS_2
    Public BookingAdditionalType2 As Integer    'ZUS_2_TYP
    Public BookingAdditional3 As Integer       'ZUS_3
    Public BookingAdditionalType3 As Integer    'ZUS_3_TYP
    ''' <summary>
    ''' tBKEXPORT is an Integer, not a Boolean, so it can hold more than two states. It starts at 0.
    ''' </summary>
    Public tBKEXPORT As Integer    'EXPORT

    '****************************************************************************
    '*  Buchungs-Daten                                                          *
    '****************************************************************************
    Private _bookingPositionRow As DataRow

    ''' <summary>
    ''' BookingPositionBookingSequence is Long, the same type as BookingSequence, so position values
    ''' can be matched to a booking by plain equality.
    ''' </summary>
    Public BookingPositionBookingSequence As Long     'Pers-ID
    Public BookingPositionSequence As Long     'LfdNr.
    ''' <summary>
    ''' BookingPositionTime and BookingPositionCode are Long, while the comparable correction and
    ''' punch fields (AttendanceCorrectionTime, tBUPZEIT, tBUPBSKEY) are Integer. Copying them across narrows and
    ''' throws OverflowException above 2,147,483,647.
    ''' </summary>
    Public BookingPositionTime As Long      'Zeit
    Public BookingPositionCode As Long     'Key

    '****************************************************************************
    '*  LET-Daten                                                               *
    '****************************************************************************

    '** Tabellenfelder **

    '****************************************************************************
    '*  LP-Daten                                                                *
    '****************************************************************************
    Private _workPlanRow As DataRow

    '** Tabellenfelder **
    Public tLPSTORT As Long         'Standort
    Public WorkPlanOperationNumber As Long         'Betrieb
    Public WorkPlanNumber As String          'Routen-Nr.
    Public tLPAKTIV As Boolean      'Aktiv
    Public tLPNACH As String        'Nachf.Station
    Public WorkPlanPreviousStation As String         'Vorg.Station
    ''' <summary>
    ''' tLPURLTAGE and tLPURLREST are Double and keep fractional values such as 12.5. tLPURLANF is
    ''' Long.
    ''' </summary>
    Public tLPURLTAGE As Double     'Urlaubstage
    Public tLPURLANF As Long        'Urlaub Anfangsdatum
    Public tLPURLREST As Double     'Urlaub Resttage
    ''' <summary>
    ''' WorkPlanTimeAccount is Long, so a minute balance can go far beyond the Integer limit of
    ''' 2,147,483,647 without overflowing.
    ''' </summary>
    Public WorkPlanTimeAccount As Long       'Zeitkonto Minuten
    Public WorkPlanTimeModelNumber As Long          'Zeitmodell-Nr.
    Public WorkPlanCostCenter As String        'Kostenstelle

    '****************************************************************************
    '*  AK-Daten                                                           *
    '****************************************************************************
    Public AttendanceCorrectionRow As DataRow

    '****************************************************************************
    '*  AKF-Daten (Anwesend-Korrektur-Felder)                                        *
    '****************************************************************************
    Public AttendanceCorrectionDetailRow As DataRow

    '** Tabellenfelder **
    Public AttendanceCorrectionBookingSequence As Long     'Buchungs.LfdNr
    Public AttendanceCorrectionSequence As Long     'Tagesinfo LfdNr.
    Public AttendanceCorrectionTime As Integer   'Zeit
    ''' <summary>
    ''' tAKBSKEY is Integer, the same type as tBSKEY in the booking-code area, so the two compare
    ''' directly.
    ''' </summary>
    Public tAKBSKEY As Integer  'BS-Key
    Public AttendanceCorrectionGps As String     'GPS

    '****************************************************************************
    '*  AM-Daten                                           *
    '****************************************************************************
    Public MonthlyAttendanceRow As DataRow

    '****************************************************************************
    '*  AMF-Felder                                                              *
    '****************************************************************************
    Public MonthlyAttendanceDetailRow As DataRow

    '** Tabellenfelder **
    Public MonthlyAttendanceSequence As Long
    Public MonthlyAttendanceYear As Integer
    ''' <summary>
    ''' tAMMONAT and tAMTAG are Byte, which holds 0 to 255. Assigning a larger value, for example
    ''' 256 from an Integer, throws OverflowException. tMTMONAT and tMOMONAT are Integer fields.
    ''' </summary>
    Public tAMMONAT As Byte
    Public tAMMAND As String
    Public tAMSTORT As String
    Public MonthlyAttendancePersonNumber As String
    Public tAMPNNAME As String
    Public tAMTAG As Byte
    Public tAMBEGINN As Integer
    Public tAMPAUSE As Integer
    Public tAMENDE As Integer
    Public tAMARBZEIT As Integer
    Public MonthlyAttendanceAbsent As String
    Public tAMBEMERK As String
    ''' <summary>
    ''' tAMDATUM is a String, while the other date fields in this class are Long, Integer or Date.
    ''' Moving a date between them needs parsing or formatting.
    ''' </summary>
    Public tAMDATUM As String

    '****************************************************************************
    '*  AT-Daten                                                           *
    '****************************************************************************
    Public DailyAttendanceRow As DataRow

    '****************************************************************************
    '*  ATF-Felder                                                              *
    '****************************************************************************
    Public DailyAttendanceDetailRow As DataRow

    '** Tabellenfelder **
    Public DailyAttendancePersonNumber As String
    Public tATNAME As String
    Public tATTYP As String
    Public tATHINWEIS As String

    ''' <summary>
    ''' The nine TimeFrom/BS pairs are separate named fields, not an array, so they cannot be walked
    ''' in a loop by index. Code that handles all nine must name each one, and a tenth slot would
    ''' mean new fields plus changes wherever the pairs are copied.
    ''' </summary>
    Public DailyAttendanceTimeFrom1 As Integer
    ''' <summary>
    ''' tATBS1 to tATBS9 are Integer, the same type as tBSKEY, so each can be compared with a
    ''' booking code without conversion.
    ''' </summary>
    Public tATBS1 As Integer
    Public DailyAttendanceTimeFrom2 As Integer
    Public tATBS2 As Integer
    Public DailyAttendanceTimeFrom3 As Integer
    Public tATBS3 As Integer
    Public DailyAttendanceTimeFrom4 As Integer
    Public tATBS4 As Integer
    Public DailyAttendanceTimeFrom5 As Integer
    Public tATBS5 As Integer
    Public DailyAttendanceTimeFrom6 As Integer
    Public tATBS6 As Integer
    Public DailyAttendanceTimeFrom7 As Integer
    Public tATBS7 As Integer
    Public DailyAttendanceTimeFrom8 As Integer
    Public tATBS8 As Integer
    Public DailyAttendanceTimeFrom9 As Integer
    Public tATBS9 As Integer

    '****************************************************************************
    '*  MT-Daten                                                           *
    '****************************************************************************
    Public MonthlyTotalRow As DataRow

    '** Tabellenfelder **
    Public MonthlyTotalSequence As Long
    Public tMTMANR As String
    Public tMTSTORT As String
    Public MonthlyTotalPersonNumber As String
    Public MonthlyTotalYear As Integer
    Public tMTMONAT As Integer
    Public tMTNAME As String
    Public MonthlyTotalDepartment As String
    Public MonthlyTotalDepartmentText As String
    Public MonthlyTotalCostCenter As String
    Public MonthlyTotalCostCenterText As String
    Public tMTBEMERK As String
    ''' <summary>
    ''' These working times are Integer, while the leave and sickness counts below are Double. Copying
    ''' a Double count into them rounds half to even, so 2.5 becomes 2 and 3.5 becomes 4.
    ''' </summary>
    Public MonthlyTotalActualTime As Integer
    Public MonthlyTotalTargetTime As Integer
    Public MonthlyTotalAccountBalance As Integer
    ''' <summary>
    ''' The Double day fields keep fractional counts such as 0.5 or 2.5 without rounding.
    ''' </summary>
    Public MonthlyTotalLeaveDays As Double
    Public tMTSOUTG As Double
    Public MonthlyTotalSickDays As Double
    Public MonthlyTotalTrainingDays As Double
    Public MonthlyTotalChildSickDays As Double

    '****************************************************************************
    '*  TP-Daten                                                                *
    '****************************************************************************
    Public DayPlanRow As DataRow

    '** Tabellenfelder **
    Public DayPlanSequence As Long     'LfdNr.
    Public tTPTAG As String
    Public tTPTYP As String      'Typ

    '****************************************************************************
    '*  PM-Daten (Protokoll Monatsabschluss)                         *
    '****************************************************************************
    Public MonthlySummaryLogRow As DataRow

    '** Tabellenfelder **
    Public tPMMANR As String       'Mandant
    Public tPMSTORT As String      'Standort
    Public MonthlySummaryLogPersonNumber As String       'Personal-Nr.
    ''' <summary>
    ''' tPMDATUM is Integer, while booking dates such as tBKDATUM and tBUKDATUM are Long, and
    ''' tPMDRUDAT is a String. The three date representations do not convert into one another
    ''' implicitly without risk of overflow or parse errors.
    ''' </summary>
    Public tPMDATUM As Integer     'm-Datum
    Public MonthlySummaryLogSequence As Long        'LfdNr.
    Public tPMNAME As String       'Merker
    Public tPMTEXT As String       'Text
    Public tPMDRUDAT As String       'Druck-Datum

    '****************************************************************************
    '*  0-Daten                                                                 *
    '****************************************************************************
    Public GenericRow As DataRow

    '****************************************************************************
    '*  AB-Daten (Abteilung)                                                    *
    '****************************************************************************
    Public DepartmentRow As DataRow

    '****************************************************************************
    '*  ABF-Daten (Abteilung-Felder)                                            *
    '****************************************************************************
    Public DepartmentDetailRow As DataRow

    '** Tabellenfelder **
    Public DepartmentSequence As Long
    Public tABMANR As String
    Public tABSTORT As String
    Public DepartmentNumber As String
    Public DepartmentDescription As String

    '****************************************************************************
    '*  AC-Daten (Zugriffskontrolle)                                                 *
    '****************************************************************************

    '****************************************************************************
    '*  ACF-Daten (Zugriffskontrolle-Felder)                                          *
    '****************************************************************************
    Public AccessControlDetailRow As DataRow

    '** Tabellenfelder **

    '****************************************************************************
    '*  AU-Daten (Auftrag)                                                    *
    '****************************************************************************
    Public OrderRow As DataRow

    '****************************************************************************
    '*  AUF-Daten (Auftrag-Felder)                                            *
    '****************************************************************************
    Public OrderDetailRow As DataRow

    '** Tabellenfelder **

    Public tAUMANR As String
    Public tAUSTORT As String
    Public tAUNR As String
    Public OrderDescription As String
    Public tAUBEMERK As String
    ''' <summary>
    ''' tAUTRANSDAT and tAUERFDAT are Date value fields. They never hold a null: until loaded they
    ''' are Date.MinValue, 1 January 0001, and a database NULL has to be mapped to some value before
    ''' it can be stored in them.
    ''' </summary>
    Public tAUTRANSDAT As Date
    Public tAUERFDAT As Date
    Public tAUERLEDIGT As Boolean

    '****************************************************************************
    '*  BUK-Daten (Buchungen)
    '****************************************************************************

    '****************************************************************************
    '*  BUKF-Daten (Buchungsköpfe-Felder)
    '****************************************************************************
    Public BookingCalendarDetailRow As DataRow

    '** Tabellenfelder **

    '****************************************************************************
    '*  BUP-Daten (Buchungen-Positionen)
    '****************************************************************************
    Public BookingPunchRow As DataRow

    '****************************************************************************
    '*  BUPF-Daten (Buchungsköpfe-Felder)
    '****************************************************************************
    Public BookingPunchDetailRow As DataRow

    '** Tabellenfelder **
    Public tBUPBULFD As Long      'BU-LfdNr.
    Public BookingPunchSequence As Long       'LfdNr.
    Public tBUPZEIT As Integer       'Zeit
    ''' <summary>
    ''' tBUPBSKEY is Integer like tBSKEY, while BookingKey and BookingPositionCode are Long. Copying
    ''' a Long key into this field narrows.
    ''' </summary>
    Public tBUPBSKEY As Integer       'Bewegungsschlüssel
    Public BookingPunchGps As String       'GPS

    '****************************************************************************
    '*  BS-Daten (Bewegungsschlüssel)
    '****************************************************************************
    Public BookingCodeRow As DataRow

    '** Tabellenfelder **
    Public BookingCodeSequence As Long      'LfdNr.
    ''' <summary>
    ''' tBSKEY is the Integer type that the other key fields share (tAKBSKEY, tBUPBSKEY, tATBS1 to
    ''' tATBS9).
    ''' </summary>
    Public tBSKEY As Integer
    Public tBSTEXT As String
    Public BookingCodeShortName As String
    ''' <summary>
    ''' These Boolean flags are separate fields that default to False. The declarations do not stop
    ''' a code from being marked, for example, both tBSURLAUB and tBSKRANK.
    ''' </summary>
    Public tBSAZEIN As Boolean   'AZ ein.
    Public tBSAZAUS As Boolean   'AZ aus.
    Public BookingCodeCountsWorkTime As Boolean
    Public tBSURLAUB As Boolean
    Public BookingCodeFree As Boolean
    Public tBSKRANK As Boolean
    Public BookingCodeAbsent As Boolean
    Public BookingCodeOffSite As Boolean

    '****************************************************************************
    '*  EP-Daten (Einsatzplanung)
    '****************************************************************************
    ''' <summary>
    ''' ShiftPlanDataSet sits beside ShiftPlanTable. A DataTable can belong to only one DataSet at a
    ''' time, so adding ShiftPlanTable here while it is already in another DataSet throws
    ''' ArgumentException.
    ''' </summary>
    Public ShiftPlanDataSet As DataSet

    '****************************************************************************
    '*  EPF-Daten (Einsatzplanung-Felder)
    '****************************************************************************
    Public ShiftPlanDetailRow As DataRow

    Public ShiftPlanExtraDetailRow As DataRow

    '** Tabellenfelder **

    '****************************************************************************
    '*  FT-Daten (Feiertage)
    '****************************************************************************

    '****************************************************************************
    '*  FTF-Daten (Feiertage-Felder)
    '****************************************************************************
    Public HolidayDetailRow As DataRow

    '** Tabellenfelder **
    Public tFTMANR As String        'Mandant
    Public tFTSTORT As String        'Standort

    '****************************************************************************
    '*  KW-Daten (Kennwort)
    '****************************************************************************

    '****************************************************************************
    '*  KWF-Daten (Kennwort-Felder)                              *
    '****************************************************************************
    Public PasswordDetailRow As DataRow

    '** Tabellenfelder **

    '****************************************************************************
    '*  KS-Daten (Kostenstellen)
    '****************************************************************************

    '****************************************************************************
    '*  KSF-Daten (Kostenstellen-Felder)
    '****************************************************************************
    Public CostCenterDetailRow As DataRow

    '** Tabellenfelder **
    Public CostCenterSequence As Long       'LfdNr.
    Public tKSMANR As String      'Mandant
    Public tKSSTORT As String     'Standort

    '****************************************************************************
    '*  LZ-Daten (Lizenz)
    '****************************************************************************


    '** Tabellenfelder **

    '****************************************************************************
    '*  MA-Daten (Mandanten)
    '****************************************************************************
    Public ClientRow As DataRow
    ''' <summary>
    ''' ClientDataSet follows the same rule as ShiftPlanDataSet: ClientTable can join it only if
    ''' it is not already part of another DataSet.
    ''' </summary>
    Public ClientDataSet As DataSet

    '** Tabellenfelder **
    Public tMANR As String          'Mandant-Nr.
    Public tMABEZ As String        'Bezeichnung

    '****************************************************************************
    '*  MO-Daten (Monats-Statistik
    '****************************************************************************
    Public MonthlySummaryRow As DataRow

    '** Tabellenfelder **
    Public MonthlySummarySequence As Long         'LfdNr.
    Public tMOMANR As String        'Mandant
    Public tMOSTORT As String       'Standort
    Public MonthlySummaryPersonNumber As String        'Person
    Public tMOJAHR As Integer       'Jahr
    Public tMOMONAT As Integer      'Monat
    Public tMOBEMERK As String      'Bemerkung
    ''' <summary>
    ''' tMOGESAZ, tMOSTDAZ and MonthlySummaryAccountBalance are Integer, while the leave and sickness
    ''' fields after them are Double. This mirrors the Integer and Double split of the MT fields.
    ''' </summary>
    Public tMOGESAZ As Integer      'Ges. Ist
    Public tMOSTDAZ As Integer      'Ges. Soll
    Public MonthlySummaryAccountBalance As Integer      'Konto-Saldo
    Public tMOURLTG As Double       'Urlaub
    Public tMOSOUTG As Double       'S/O
    Public tMOKRATG As Double       'Krank
    Public tMOFORTG As Double       'Fortbildung
    Public MonthlySummaryChildSickDays As Double       'Kinderkrank

    '****************************************************************************
    '*  PF-Daten (Parameter-Felder)                              *
    '****************************************************************************
    Public ProfileRow As DataRow

    '****************************************************************************
    '*  PFF-Daten
    '****************************************************************************
    Public ProfileDetailRow As DataRow

    '** Tabellenfelder **
    Public ProfileSequence As Long         'LfdNr.
    Public ProfileClientNumber As String        'Mandant
    Public tPFSTORT As String       'Standort
    ''' <summary>
    ''' ProfilePersonNumber is Long, while PersonNumber and the other personnel-number fields are
    ''' String. Matching them needs a conversion that throws on non-numeric text.
    ''' </summary>
    Public ProfilePersonNumber As Long          'N-Periode
    Public ProfileStandardCalendar As Integer     'Wochenstd.kalk.
    Public ProfileBookingNumber As Long
    Public tPFINTVAL As Integer     'Intervall
    Public tPFLIZENZ As String      'Lizenz
    ''' <summary>
    ''' tPFFREISA, tPFFREISO and tPFFREIFT default to False, so an unloaded profile treats none of
    ''' these days as free.
    ''' </summary>
    Public tPFFREISA As Boolean     'Samstag frei
    Public tPFFREISO As Boolean     'Sonntag frei
    Public tPFFREIFT As Boolean     'Feiertage frei
    Public ProfileSmtpServer As String        'Email-Server
    Public ProfileMailUser As String        'Email-User
    Public ProfileMailPassword As String        'Email-Pwd.
    ''' <summary>
    ''' tPFEMPORT is a String. Turning it into a port number needs parsing, and Integer.Parse throws
    ''' FormatException on non-numeric text.
    ''' </summary>
    Public tPFEMPORT As String        'Email-Port
    Public tPFEMEIG As String       'Absender
    Public tPFEMAUTH As Boolean     'Authentifizierung
    Public ProfileMailSsl As Boolean     'SSL-Transp.
    Public tPFFTPADR As String        'ftp-Pfad
    Public ProfileFtpUser As String        'ftp-User
    Public ProfileFtpPassword As String        'ftp-Pwd.
    Public tPFFTPSTO As String
    Public tPFEXPATH As String      'Ablage-Pfad
    ''' <summary>
    ''' tPFPNTRANS and tPFAUTRANS are Integer and start at 0 until the profile is loaded.
    ''' </summary>
    Public tPFPNTRANS As Integer    'Transponder-Format
    Public tPFAUTRANS As Integer    'Auftrags-Nummer

    '****************************************************************************
    '*  PN-Daten (Personal)
    '****************************************************************************
    Public PersonRow As DataRow

    '****************************************************************************
    '*  PNF-Personal-Stammdaten
    '****************************************************************************
    Public PersonDetailRow As DataRow

    '****************************************************************************
    '*  PNO-Personal-Kostenstellen
    '****************************************************************************
    Public PersonNoteRow As DataRow

    '** Tabellenfelder **

    Public tPNID As Long        'ID
    Public tPNMANR As String      'Mandant
    Public tPNSTORT As String    'Standort
    Public PersonActive As Boolean   'Aktiv
    Public tPNANREDE As String    'Anrede
    Public tPNTITEL As String    'Titel
    Public tPNNACH As String    'Nachname
    Public tPNVOR As String    'Vorname
    Public PersonAddition As String   'P-Zusatz
    Public tPNSTRASSE As String   'Strasse
    Public PersonPostalCode As String   'Postleitzahl
    Public tPNORT As String   'Ort
    Public tPNLAND As String   'Land
    Public tPNTELEFON As String   'Telefon
    Public tPNMOBIL As String   'Mobil
    Public tPNEMAIL As String   'Email
    Public PersonCostCenter As String   'Kostenst.
    Public PersonDepartment As String   'Abteilung
    Public tPNABTLTEL As String   'Abt.Tel.
    Public tPNABTLPOS As String   'Abt.Position
    ''' <summary>
    ''' tPNGEBURT and the other Date fields of this area start as Date.MinValue and cannot hold a
    ''' database NULL directly.
    ''' </summary>
    Public tPNGEBURT As Date     'Geburtsdatum
    Public tPNGEBORT As String   'Geburtsort
    Public tPNGESCHLECHT As String   'Geschlecht
    Public tPNNAT As String   'Nationalität
    Public tPNBEMERKUNG As String   'Bemerkungen
    Public PersonMonthlyHours As Double    'M-MA-Anz.
    Public tPNURLTAGE As Double  'Urlaubstage
    Public tPNURLANF As Long    'Urlaubsjahr
    Public tPNRESTURL As Double  'Url.Resttage
    Public tPNVERFURL As Double  'Verf.Urlaub
    ''' <summary>
    ''' The three entry and exit Date pairs are separate fields, not a list, so a fourth pair would
    ''' need new fields. Unused pairs stay at Date.MinValue.
    ''' </summary>
    Public tPNEIN1 As Date     'MA-Eintritt
    Public tPNAUS1 As Date     'MA-Austritt
    Public tPNEIN2 As Date     'MA-Eintritt
    Public tPNAUS2 As Date     'MA-Austritt
    Public tPNEIN3 As Date     'MA-Eintritt
    Public tPNAUS3 As Date     'MA-Austritt
    ''' <summary>
    ''' PersonTimeModelNumber is a String, matching TimeModelNumber, whereas WorkPlanTimeModelNumber
    ''' is Long. Linking a work plan to a time model needs a conversion.
    ''' </summary>
    Public PersonTimeModelNumber As String    'Zeitmodell
    Public tPNPICPATH As String    'Bildpfad
    ''' <summary>
    ''' tPNFARBE and tPNFONT are Long values and are 0 until a record is copied in.
    ''' </summary>
    Public tPNFARBE As Long    'Farbe
    Public tPNFONT As Long    'Schriftart
    Public tPNAENDDAT As Date     'Änderungsdatum
    Public PersonChangedUser As String   'Änderungsbediener
    '****************************************************************************
    '*  PK-Daten (Personal-Kalender)
    '****************************************************************************
    Public PersonnelCalendarRow As DataRow

    '****************************************************************************
    '*  PKF-Kalender-Felder
    '****************************************************************************
    Public PersonnelCalendarDetailRow As DataRow

    '** Tabellenfelder **
    Public tPKID As Long        'ID
    Public PersonnelCalendarClientNumber As String    'Mandant
    Public tPKSTORT As String    'Standort
    Public PersonnelCalendarPersonNumber As String    'Personal-Nr.
    Public tPKDATUM As Integer      'Datum
    Public PersonnelCalendarType As String    'Typ
    Public tPKBEMERK As String   'Bemerkung

    '****************************************************************************
    '*  PR-Daten (Protokoll)
    '****************************************************************************
    Public ProtocolRow As DataRow

    '****************************************************************************
    '*  SO-Daten (Standort)                                 *
    '****************************************************************************

    '** Tabellenfelder **

    '****************************************************************************
    '*  SU-Daten (Stempeluhren)
    '****************************************************************************

    '****************************************************************************
    '*  SUF-Daten (Stempeluhr-Felder)
    '****************************************************************************
    Public TimeClockDetailRow As DataRow

    '** Tabellenfelder **

    '****************************************************************************
    '*  UA-Daten (Urlaubsanträge)
    '****************************************************************************
    Public LeaveRequestRow As DataRow

    '****************************************************************************
    '*  UAF-Daten (Urlaubsanträge-Felder)
    '****************************************************************************
    Public LeaveRequestDetailRow As DataRow

    '** Tabellenfelder **
    Public LeaveRequestSequence As Long      'LfdNr.
    Public tUAMANR As String      'Mandant
    Public tUASTORT As String      'Standort
    Public LeaveRequestPersonNumber As String      'Personalnummer
    ''' <summary>
    ''' The from and to dates are Long, and their types, tUAURLTYP and tUASTATUS, are Byte. Those
    ''' accept only 0 to 255, and any larger value throws OverflowException on assignment.
    ''' </summary>
    Public tUAVONDAT As Long      'Von-Datum
    Public tUAVONTYP As Byte     'Von-Typ
    Public tUABISDAT As Long      'Bis-Datum
    Public tUABISTYP As Byte      'Bis-Typ
    Public tUAURLTYP As Byte      'Urlaubs-Typ
    Public tUASTATUS As Byte      'Status
    Public LeaveRequestCreatedDate As Long      'Erfassungsdatum
    Public tUABEARBDAT As Long      'Bearbeitungsdatum
    Public tUAGENDAT As Long      'Genehmigungsdatum
    Public tUAABGELDAT As Long      'Abgelehnt-Datum
    ''' <summary>
    ''' tUALOESCH is a Long like the date fields around it and starts at 0.
    ''' </summary>
    Public tUALOESCH As Long      'keine Löschung
    Public tUABEMERK As String      'Bemerkung

    '****************************************************************************
    '*  ZM-Daten (Zeitmodelle)
    '****************************************************************************
    Public TimeModelRow As DataRow

    '****************************************************************************
    '*  ZMF-Daten (Zeitmodelle-Felder)
    '****************************************************************************
    Public TimeModelDetailRow As DataRow

    '** Tabellenfelder **
    Public TimeModelSequence As Long        'Zeitmodell-Lfd-Nr.
    Public TimeModelClientNumber As String        'Mandant
    Public tZMSTORT As String        'Standort
    Public TimeModelNumber As String        'Zeitmodell-Nr.
    Public TimeModelDescription As String        'Bezeichnung
    Public TimeModelShortName As String        'Kurzbez.
    ''' <summary>
    ''' TimeModelWeekly and tZMSCHICHT are independent Booleans that default to False. Nothing here
    ''' stops both from being True or both False.
    ''' </summary>
    Public TimeModelWeekly As Boolean        'Zeitmodell-Typ
    Public tZMSCHICHT As Boolean        'Zeitmodell-Typ : n/a
    Public TimeModelCardMinimum As Integer     'Mindest-pause : n/a
    '****************************************************************************
    '*  ZT-Daten (Zeitmodelle-Tage)                             *
    '****************************************************************************
    Public TimeModelScheduleRow As DataRow

    '****************************************************************************
    '*  ZTF-Daten (Zeitmodelle-Tage-Felder)                              *
    '****************************************************************************
    Public TimeModelScheduleDetailRow As DataRow

    '** Tabellenfelder **
    Public TimeModelScheduleSequence As Long        'LfdNr.
    Public TimeModelScheduleModelSequence As Long        'Zeitmodell-Lfd-Nr.
    Public TimeModelScheduleDay As Integer        'Tag
    ''' <summary>
    ''' TimeModelScheduleDailyHours is a Double, unlike the Integer time fields around it, so it
    ''' keeps fractional values.
    ''' </summary>
    Public TimeModelScheduleDailyHours As Double        'AZ in %
    Public TimeModelScheduleAccountStart As Integer        'Anfang
    Public TimeModelScheduleAccountEnd As Integer        'Ende
    Public TimeModelScheduleStart As Integer        'Anfang
    Public tZTEND As Integer        'Ende
    Public TimeModelScheduleCardStart As Integer
    Public tZTKAREND As Integer
    ''' <summary>
    ''' The three period groups share the type, start, end and total shape of the BookingCalendar
    ''' periods, which allows a one-to-one copy per period.
    ''' </summary>
    Public TimeModelSchedulePeriod1Type As Integer        'Pausentyp I
    Public TimeModelSchedulePeriod1Start As Integer        'P1-Anfang
    Public tZTP1END As Integer        'P1-Ende
    Public TimeModelSchedulePeriod1Total As Integer        'P1-Gesamt
    Public TimeModelSchedulePeriod2Type As Integer        'Pausentyp 2
    Public TimeModelSchedulePeriod2Start As Integer        'P2-Anfang
    Public tZTP2END As Integer        'P2-Ende
    Public TimeModelSchedulePeriod2Total As Integer        'P2-Gesamt
    Public TimeModelSchedulePeriod3Type As Integer        'Pausentyp 3
    Public TimeModelSchedulePeriod3Start As Integer        'P3-Anfang
    Public tZTP3END As Integer        'P3-Ende
    Public TimeModelSchedulePeriod3Total As Integer        'P3-Gesamt

    ''' <summary>
    ''' SharedCommandBuilder is Shared and created without an adapter, so its DataAdapter must be
    ''' set before it can generate insert, update or delete commands. A command builder serves one
    ''' adapter at a time: assigning it to another adapter from any instance detaches it from the
    ''' previous one for all instances.
    ''' </summary>
    Public Shared SharedCommandBuilder As New OleDb.OleDbCommandBuilder

End Class
