' Dialog that edits one alarm setting for one machine inside a shared collection. Machines are
' keyed by name, and each holds settings keyed by alarm ID. The caller sets the three public
' fields before showing it. Load copies any existing setting into the controls, and OK creates
' missing entries and writes the controls back. Remove deletes the setting. Cancel closes without
' changes.
Namespace DalbeTix
Public Class frmCustomAlarmSetting

    'These properties are set before showing.
    Public colCustomMachineAlarms As Collection
    Public MachineName As String = ""
    Public AlarmUniqueID As String = ""

    ''' <summary>
    ''' Set by Remove so a later OK closes without recreating the deleted setting.
    ''' </summary>
    Private ItemRemoved As Boolean = False

    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        ' With no machine or alarm ID, OK returns before Close, so the dialog stays open.
        If MachineName = "" Then Return
        If AlarmUniqueID = "" Then Return
        Try
            ' Contains checks by key, so each machine name gets one CustomMachineAlarms entry.
            If colCustomMachineAlarms.Contains(MachineName) = False Then
                Dim objCustomAlarm As New CustomMachineAlarms
                objCustomAlarm.MachineName = Me.MachineName
                colCustomMachineAlarms.Add(objCustomAlarm, Me.MachineName)
            End If
        Catch ex As Exception
            'item already exists
        End Try
        If ItemRemoved = False Then
            Try
                With CType(colCustomMachineAlarms(Me.MachineName), CustomMachineAlarms)
                    If .colAlarmSettings.Contains(AlarmUniqueID) = False Then
                        Dim objAlarmSetting As New AlarmSetting
                        objAlarmSetting.UniqueID = AlarmUniqueID
                        ' IDs prefixed "<SMART>" are flagged as SMART attributes; Load disables
                        ' their threshold.
                        If AlarmUniqueID.StartsWith("<SMART>") Then
                            objAlarmSetting.SMARTAttribute = True
                        End If
                        .colAlarmSettings.Add(objAlarmSetting, AlarmUniqueID)
                    End If
                End With
            Catch ex As Exception
                'item already exists
            End Try
            Try
                ' Items are fetched by key as Object, so this access is late-bound. The Catch
                ' swallows any lookup failure.
                With CType(colCustomMachineAlarms(Me.MachineName).colAlarmSettings(AlarmUniqueID), AlarmSetting)
                    .IgnoreAlarm = chkIgnoreAlarms.Checked
                    .CustomThreshold = numThreshold.Value
                End With
            Catch ex As Exception
            End Try
        End If
        Me.Close()
    End Sub

    Private Sub frmCustomAlarmSetting_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            ' If the machine or setting is missing, the lookup throws and the controls keep their
            ' designer defaults.
            With CType(colCustomMachineAlarms(Me.MachineName).colAlarmSettings(AlarmUniqueID), AlarmSetting)
                chkIgnoreAlarms.Checked = .IgnoreAlarm
                numThreshold.Value = .CustomThreshold
            End With
        Catch ex As Exception
            'item doesn't exist
        End Try
        If AlarmUniqueID.StartsWith("<SMART>") Then
            numThreshold.Enabled = False
        End If
    End Sub


    Private Sub Button2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2.Click
        Me.Close()
    End Sub

    Private Sub Button3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3.Click
        Try
            ' Removes by key. A repeated click throws and returns, but ItemRemoved is already True
            ' by then.
            colCustomMachineAlarms(Me.MachineName).colAlarmSettings.Remove(Me.AlarmUniqueID)
        Catch ex As Exception
            'the Remove might fail if the user clicks it multiple times
            Return
        End Try
        ItemRemoved = True
    End Sub
End Class
End Namespace
