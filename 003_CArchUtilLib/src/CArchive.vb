''' <summary>
''' Runs one archive pass as a reusable component. Archive_Main stores the execution mode and SQL
''' connection settings in shared globals, then loads the configuration, opens the archive and
''' checks the license, and stops at the first of these that returns False. A licensed run scripts
''' SQL, saves the configuration XML and optionally checks the result in. It raises ActionChange
''' before each stage and forwards CActivityDetail's level and detail events through that same
''' event. Subscribers request cancellation by setting the ByRef Cancel argument, which is
''' gbCancelRequested, and that flag is tested between stages.
''' </summary>
Public Class CArchive
    Inherits System.ComponentModel.Component

#Region " Component Designer generated code "

  Public Sub New(ByVal Container As System.ComponentModel.IContainer)
        ' Chaining to New() makes InitializeComponent run before the instance is added to the
        ' container.
        MyClass.New()

        'Required for Windows.Forms Class Composition Designer support
        Container.Add(Me)
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Component Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    'Component overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Owned components are released only on an explicit dispose, not during finalization.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Component Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Component Designer
    'It can be modified using the Component Designer.
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        components = New System.ComponentModel.Container
    End Sub

#End Region

    Public Event ActionChange(ByVal Action As String, ByVal Type As String, ByRef Cancel As Boolean)

    Public Sub Archive_Main(ByVal iExecutionMode As Short, _
                            Optional ByVal sSQLServer As String = Nothing, _
                            Optional ByVal bUseTrusted As Boolean = False, _
                            Optional ByVal sSQLLogin As String = Nothing, _
                            Optional ByVal sSQLPassword As String = Nothing)

        ' The cancel flag is reset here so that a request left over from an earlier run does not
        ' stop this one.
        giExecutionMode = iExecutionMode
        gsSelectedSQLServer = sSQLServer
        gbSQLUseTrusted = bUseTrusted
        gsSQLLoginName = sSQLLogin
        gsSQLPassword = sSQLPassword
        gbCancelRequested = False
        Try
            If LoadConfig() Then
                If ArchiveOpen() Then
                    If CheckLicense() Then
                        ' Forwarding is wired only after licensing passes, so progress from
                        ' scripting and check-in reaches ActionChange subscribers as Level and
                        ' Detail messages.
                        AddHandler mActivityDetail.ActivityLevelChange, AddressOf mActivityDetail_ActivityLevelChange
                        AddHandler mActivityDetail.ActivityDetailChange, AddressOf mActivityDetail_ActivityDetailChange
                        RaiseEvent ActionChange("Generating Scripts", "Action", gbCancelRequested)
                        ScriptSQL_Main()
                        ' Empty text is sent for all three message types, and any subscriber can
                        ' set the cancel flag during these calls before it is tested below.
                        RaiseEvent ActionChange("", "Action", gbCancelRequested)
                        RaiseEvent ActionChange("", "Level", gbCancelRequested)
                        RaiseEvent ActionChange("", "Detail", gbCancelRequested)
                        ' The cancel flag is tested after scripting and again after saving. A
                        ' cancel raised during check-in is not tested, so that path logs Archive
                        ' Complete.
                        If Not gbCancelRequested Then
                            RaiseEvent ActionChange("Saving Configuration XML File", "Action", gbCancelRequested)
                            SaveConfigToXMLFile()
                            If Not gbCancelRequested Then
                                If gbDoCheckIn Then
                                    RaiseEvent ActionChange("Archiving to SourceSafe", "Action", gbCancelRequested)
                                    Checkin_Main()
                                    RemoveHandler mActivityDetail.ActivityDetailChange, AddressOf mActivityDetail_ActivityDetailChange
                                    RemoveHandler mActivityDetail.ActivityLevelChange, AddressOf mActivityDetail_ActivityLevelChange
                                End If
                                ArchiveLogEvent("Archive Complete")
                            Else
                                ArchiveLogEvent("Archive Canceled")
                            End If
                        Else
                            ArchiveLogEvent("Archive Canceled")
                        End If
                    Else
                        ' Only execution mode 1 also writes to the application log. Every
                        ' unlicensed run gets the contact line in the archive log.
                        If giExecutionMode = 1 Then
                            ArchiveLogEvent("Command line available only for fully licensed Archive Utility.")
                            ApplicationLogEvent("Archive Console", "Unable to verify Archive Utility license. Please contact Pat at pat@licensing.example for licensing info.")
                        End If

                        ArchiveLogEvent("Please contact Pat at pat@licensing.example for licensing info.")

                    End If

                End If

            End If
        Finally
            ' The archive log is closed and the component disposed after every call, whether the
            ' run finished, was refused or threw.
            If Not gstrmArchiveLog Is Nothing Then gstrmArchiveLog.Close()
            Dispose()
        End Try

    End Sub

    Private Sub mActivityDetail_ActivityDetailChange(ByVal Action As String, ByRef Cancel As Boolean)

        ' The handler's own Cancel argument is ignored. The shared flag is passed instead, so a
        ' subscriber's cancel reaches the global that the stages test.
        RaiseEvent ActionChange(Action, "Detail", gbCancelRequested)

    End Sub

    Private Sub mActivityDetail_ActivityLevelChange(ByVal Action As String, ByRef Cancel As Boolean)

        RaiseEvent ActionChange(Action, "Level", gbCancelRequested)

    End Sub
End Class
