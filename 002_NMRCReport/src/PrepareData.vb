' Prepares the data for one report run before it is rendered. doit loads the run by its reference,
' marks it as preparing data, and compares the run's parent report identifier against a fixed
' chain of identifiers; the first match decides which late-bound tGSLA COM object, if any, is
' created and given the run reference to fill the data. When the match succeeds the run is moved
' to the render state, while any exception is logged and yields False with no further state
' change. Before the first SLA monitor preparation, checkSLASettings seeds several SLA lookup
' tables and one setting row when they are empty.
Imports NMRCBase
Public Class PrepareData
    ''' <summary>
    ''' One log writer shared by doit and checkSLASettings for their debug and error entries.
    ''' </summary>
    Private m_logfile As New NMRCBase.LogFile
    ''' <summary>
    ''' Run reference used to load the ReportRun and passed, narrowed to Integer, to every tGSLA
    ''' preparation call; it stays 0 after the parameterless constructor until doit(reportrunref)
    ''' sets it.
    ''' </summary>
    Private m_reportrunref As Long
    Public ex As Exception

    Public Sub New()

    End Sub
    ''' <summary>
    ''' Stores the reference so a later parameterless doit call can work on this run.
    ''' </summary>
    Public Sub New(ByVal reportrunref As Long)
        m_reportrunref = reportrunref
    End Sub
    ''' <summary>
    ''' Overwrites any reference given to the constructor and then runs the normal preparation, so
    ''' the same instance can be reused for several runs in sequence.
    ''' </summary>
    Public Function doit(ByVal reportrunref As Long) As Boolean
        m_reportrunref = reportrunref
        Return doit()
    End Function
    ''' <summary>
    ''' Returns True once the run has been moved to the render state. Returns False if any step
    ''' throws, including loading the run, a COM creation or call, or narrowing the reference.
    ''' </summary>
    Public Function doit() As Boolean
        ' Decides the final state change below: True leads to STATE_RENDER_REPORT, False to
        ' STATE_ERROR.
        Dim change_state As Boolean = False
        Dim reportrun_id As Integer = 0
        Dim group_hardware As Object
        Dim groupuuid As New UUID
        Dim reportrun As Object
        Try
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '   holen aller zu fuellenden Daten
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            reportrun = New ReportRun(m_reportrunref, "")
            ' The state is set before the identifier chain runs. An exception later in the method
            ' leaves the run in the prepare state, because the Catch only logs and returns.
            reportrun.changeState(reportrun.STATE_PREPARE_DATA)
            m_logfile.debugLog("prepare data started.", 0, "NMRCREPORT", "NMRCREPORT.doit()", 0)

            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ' Testreports Hosting
            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            If groupuuid.equal(reportrun.parentreportuuid, "E1E91008-E5D7-4B05-B9D8-4D990CC9A6B9") Then
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Alarming
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                change_state = True

            ElseIf groupuuid.equal(reportrun.parentreportuuid, "23571356-3C5B-4E72-9935-4EA435124F85") Then
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Einzelgeraeteverfuegbarkeiten
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                change_state = True

            ElseIf groupuuid.equal(reportrun.parentreportuuid, "67CCFB3F-AC67-49DB-B6A8-7965AD44A0A8") Then
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Gruppenverfuegbarkeit
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                change_state = True

            ElseIf groupuuid.equal(reportrun.parentreportuuid, "8C16906F-DD2D-4F07-B49B-88A6D7DAD312") Then
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' End to End
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                change_state = True

            ElseIf groupuuid.equal(reportrun.parentreportuuid, "73829494-96B6-48CB-8896-EF7FDDAAE82C") Then
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Applications
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                change_state = True

            ElseIf groupuuid.equal(reportrun.parentreportuuid, "02F923CA-F979-49BE-B196-FDB564E9BFD2") Then
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Netzwerkzone Uebersicht
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                change_state = True

            ElseIf groupuuid.equal(reportrun.parentreportuuid, "1F86D71F-A0FE-4916-872C-3B77FC608C79") Then
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Netzwerkzone ausfuehrlich
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                change_state = True

            ElseIf groupuuid.equal(reportrun.parentreportuuid, "2402CBAA-51E9-4CCC-99EF-2578D65F2454") Then
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Prozentuale Veraenderung der Netzwerkzone
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                change_state = True

            ElseIf groupuuid.equal(reportrun.parentreportuuid, "89B6CB9A-16C3-4970-B77B-F11617E126CF") Then
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Standort Uebersicht (RW)
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                change_state = True

            ElseIf groupuuid.equal(reportrun.parentreportuuid, "EF906F44-2512-4130-B5AD-8F63ACE15E2B") Then
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Standort ausfuehrlich (TO)
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                group_hardware = CreateObject("tGSLA.IMGroupHardware")
                ' CInt narrows the Long reference. A value above 2147483647, for example
                ' 3000000000, raises an OverflowException that the Catch below logs, so doit
                ' returns False and the state stays unchanged.
                reportrun_id = group_hardware.mainSingleHardwareSoftware(CInt(m_reportrunref))
                change_state = True
            ElseIf groupuuid.equal(reportrun.parentreportuuid, "E1A15354-D429-4CC4-BFEF-142EB5196A56") Then
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Standort ausfuehrlich (RW)
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                group_hardware = CreateObject("tGSLA.IMGroupHardware")
                ' Each branch from here on creates the same tGSLA.IMGroupHardware ProgID but calls
                ' a different main method. Adding a report type therefore means adding another
                ' ElseIf with its identifier and method, placed before the final Else.
                reportrun_id = group_hardware.mainGroupHardware(CInt(m_reportrunref))
                change_state = True
            ElseIf groupuuid.equal(reportrun.parentreportuuid, "2132D24D-E633-4A06-B7EC-C6337B8E1234") Then
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Serverplattform (RW)
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                group_hardware = CreateObject("tGSLA.IMGroupHardware")
                reportrun_id = group_hardware.mainGroupHardwareByNode(CInt(m_reportrunref))
                change_state = True
            ElseIf groupuuid.equal(reportrun.parentreportuuid, "910EB94D-5154-4D0B-ADA9-278BA4FB481B") Then
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Serverplattform (TO)
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                group_hardware = CreateObject("tGSLA.IMGroupHardware")
                reportrun_id = group_hardware.mainGroupSoftware(CInt(m_reportrunref))
                change_state = True

            ElseIf groupuuid.equal(reportrun.parentreportuuid, "616CF33E-BA66-429E-BE90-5BCAAA15443E") Then
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Systemänderungen (TO)
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                group_hardware = CreateObject("tGSLA.IMGroupHardware")
                reportrun_id = group_hardware.mainSingleHardwareChanges(CInt(m_reportrunref))
                change_state = True

            ElseIf groupuuid.equal(reportrun.parentreportuuid, "386AE3F6-229B-4FC9-95B1-06F062F6F58A") Then
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Systemänderungen (RW)
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                group_hardware = CreateObject("tGSLA.IMGroupHardware")
                reportrun_id = group_hardware.mainSingleSoftwareChanges(CInt(m_reportrunref))
                change_state = True

            ElseIf groupuuid.equal(reportrun.parentreportuuid, "36EF7B63-6E30-4AD8-9FDB-096D94F69085") Then
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Systemkonfiguration (TO)
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                group_hardware = CreateObject("tGSLA.IMGroupHardware")
                reportrun_id = group_hardware.mainGroupHardwareChanges(CInt(m_reportrunref))
                change_state = True
            ElseIf groupuuid.equal(reportrun.parentreportuuid, "4F14572E-0B3A-4FD3-827F-FD177830B4D4") Then
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Systemkonfiguration (RW)
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                group_hardware = CreateObject("tGSLA.IMGroupHardware")
                reportrun_id = group_hardware.mainGroupSoftwareChanges(CInt(m_reportrunref))
                change_state = True

            ElseIf groupuuid.equal(reportrun.parentreportuuid, "40372F2D-6E2A-4E86-97AB-30486A101F52") Then
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Softwarenutzung
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                group_hardware = CreateObject("tGSLA.IMGroupHardware")
                reportrun_id = group_hardware.mainSoftwareUsage(CInt(m_reportrunref))
                change_state = True

            ElseIf groupuuid.equal(reportrun.parentreportuuid, "DD839CE8-6FAC-4F46-9295-91369B67CF5B") Then
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Slamonitor
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                m_logfile.debugLog("SLA report started.", 0, "NMRCREPORT", "NMRCREPORT.doit()", 0)
                ' Runs the table seeding before the SLA data preparation. checkSLASettings catches
                ' and logs its own failures, so preparation continues even when the seeding fails.
                checkSLASettings()
                Dim sla_prepare As Object
                sla_prepare = CreateObject("tGSLA.SLAPrepare")
                ' Late-bound call on a COM object; if the ProgID is not registered, CreateObject
                ' above throws and doit returns False.
                sla_prepare.prepareMOData(CInt(m_reportrunref))
                change_state = True

            ElseIf groupuuid.equal(reportrun.parentreportuuid, "9017C760-E6F8-43FF-8A89-456C26A5C04F") Then
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' Slamonitor Step 2
                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                Dim sla_prepare2 As Object
                sla_prepare2 = CreateObject("tGSLA.SLAPrepare")
                ' The step-two variant sets this flag on the object before calling the same
                ' prepareMOData method. It does not run checkSLASettings first.
                sla_prepare2.useSoltavelStep2 = True
                sla_prepare2.prepareMOData(CInt(m_reportrunref))
                change_state = True
            Else
                ' A parent identifier that matches none of the branches is still treated as
                ' prepared, and the run moves straight to rendering.
                change_state = True
            End If

            ' Only reached when nothing above threw, so the state written here is the last one
            ' this method sets for the run.
            If change_state Then
                reportrun.changeState(reportrun.STATE_RENDER_REPORT)
            Else
                reportrun.changeState(reportrun.STATE_ERROR)
            End If
            ' Mirrors the state just written: True means render, False means error.
            Return change_state

        Catch ex As Exception
            ' Logs the full exception text, including the stack trace, under this method's name.
            ' The False return lets the caller tell a failed preparation apart from a successful
            ' one.
            m_logfile.errorLog(ex.ToString, "tNMCReport", "PrepareData.doit", 0)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Seeds fixed rows into SLA lookup tables with one T-SQL batch per table. Each batch first
    ''' checks IF NOT EXISTS, so it only inserts when the table (or, for the last batch, the
    ''' specific setting row) has no rows. A table that already holds any row is left untouched,
    ''' even if some seed rows are missing.
    ''' </summary>
    Private Sub checkSLASettings()
        Dim tdatafile As Object
        Try
            Dim sla_prepare As Object
            Dim query As Object
            sla_prepare = CreateObject("tGSLA.Database")
            ' These three initialisation calls run in this order before any query is sent through
            ' the same object.
            sla_prepare.initreg()
            sla_prepare.writeReg()
            sla_prepare.InitMain()
            query = "IF not exists (SELECT * FROM SlaSource )" & _
                    "BEGIN " & _
                    "INSERT INTO [SlaSource]([id], [name], [description])" & _
                    "SELECT 1, 'Network', '' " & _
                    "UNION SELECT 2, 'Application', '' " & _
                    "UNION SELECT 3, 'IT Service Request', '' " & _
                    "End "
            ' The first seed batch inserts nothing when SlaSource already holds any row, whatever
            ' that row contains.
            sla_prepare.execute(query)
            '
            query = "IF not exists (SELECT * FROM SlaRuletype )" & _
                    "BEGIN " & _
                    "INSERT INTO [SlaRuletype]([id], [name], [description], [sourceref])" & _
                    "SELECT 1,'Availability','',2 " & _
                    "UNION SELECT 2,'SAP Performance','',2 " & _
                    "UNION SELECT 3,'IT Service Request','',3 " & _
                    "UNION SELECT 4,'Availability','',1 " & _
                    "UNION SELECT 5,'Node Response','',1 " & _
                    "UNION SELECT 6,'Utilisation','',1 " & _
                    "UNION SELECT 7,'Error Rate','',1 " & _
                    "End "
            ' The sourceref values 2, 3 and 1 used here fall within the ids seeded into SlaSource
            ' by the batch just before.
            sla_prepare.execute(query)
            '
            query = "IF not exists (SELECT * FROM SlaPeriod ) " & _
                    "BEGIN " & _
                    "SET IDENTITY_INSERT SlaPeriod ON " & _
                    "INSERT INTO [SlaPeriod]([id], [description]) " & _
                    "SELECT 0, 'scheduled' " & _
                    "UNION SELECT 1, 'daily' " & _
                    "UNION SELECT 2, 'weekly' " & _
                    "UNION SELECT 3, 'monthly' " & _
                    "SET IDENTITY_INSERT SlaPeriod OFF " & _
                    "END "
            ' IDENTITY_INSERT is switched on so the explicit id 0 to 3 can be written, and
            ' switched off again at the end. SQL Server allows only one table per session to have
            ' it on, so each later batch that uses it depends on this one turning it off.
            sla_prepare.execute(query)
            '
            query = "IF not exists (SELECT * FROM SlaGroup ) " & _
                    "BEGIN " & _
                    "SET IDENTITY_INSERT SlaGroup ON " & _
                    "INSERT INTO [SlaGroup]([id], [grouptyperef], [name], [description], [deleted]) " & _
                    "SELECT 1, 1, 'ZALVAREX system consulting GmbH', '', 0 " & _
                    "UNION SELECT 2, 4, 'ZALVAREX AG', 'Holding Company', 0 " & _
                    "SET IDENTITY_INSERT SlaGroup OFF " & _
                    "END "
            ' The grouptyperef values 1 and 4 match ids that the next batch seeds into
            ' SlaGrouptype.
            sla_prepare.execute(query)
            '
            query = "IF not exists (SELECT * FROM SlaGrouptype ) " & _
                    "BEGIN " & _
                    "SET IDENTITY_INSERT SlaGrouptype ON " & _
                    "INSERT INTO [SlaGrouptype]([id], [name], [description] , [mandant], [deleted]) " & _
                    "SELECT 1, 'Company', '', '', 0 " & _
                    "UNION SELECT 2, 'Costcenter', '', '', 0 " & _
                    "UNION SELECT 3, 'Region', '', '', 0 " & _
                    "UNION SELECT 4, 'Other', '', '', 0 " & _
                    "SET IDENTITY_INSERT SlaGrouptype OFF " & _
                    "END "
            ' Seeds four group types with ids 1 to 4; the same IDENTITY_INSERT on/off pattern is
            ' used.
            sla_prepare.execute(query)
            '
            query = "IF not exists (SELECT * FROM ErmSCSupportLevel) " & _
                    "BEGIN " & _
                    "SET IDENTITY_INSERT ErmSCSupportLevel ON " & _
                    "INSERT INTO ErmSCSupportLevel([id],[name], lvl) " & _
                    "SELECT 1,'Support Level 1', 1 " & _
                    "UNION SELECT 2,'Support Level 2', 2 " & _
                    "UNION SELECT 3,'Support Level 3', 3 " & _
                    "UNION SELECT 4,'Support Level 4', 4 " & _
                    "UNION SELECT 5,'Support Level 5', 5 " & _
                    "SET IDENTITY_INSERT ErmSCSupportLevel OFF " & _
                    "END"
            ' Seeds five support levels in which id and lvl are equal, from 1 to 5.
            sla_prepare.execute(query)
            ' Unlike the batches above, this check looks for the one parname rather than for an
            ' empty table. DB_HD_USAGE is therefore added even when slasetting already holds other
            ' rows, and a second run never duplicates it.
            query = "IF not exists (SELECT * FROM SLASetting where parname = 'DB_HD_USAGE') " & _
                    "BEGIN  insert into slasetting(parname, parvalue, userref)  select 'DB_HD_USAGE', '1', 0 end"
            sla_prepare.execute(query)
            m_logfile.debugLog("checkSLASettings executed.", 0, "NMRCREPORT", "NMRCREPORT.checkSLASettings()", 0)

        Catch ex As Exception
            ' The failure is logged here and again through the Datafile object, and is not
            ' rethrown. If creating that object or writing to it throws, the exception reaches the
            ' Catch in doit instead.
            m_logfile.debugLog("checkSLASettings failed: " & ex.ToString, 0, "NMRCREPORT", "NMRCREPORT.checkSLASettings()", 0)
            tdatafile = CreateObject("tGSLA.Datafile")
            tdatafile.writeLog(tdatafile.LOG_ERROR, ex.ToString)
        End Try
    End Sub
End Class
