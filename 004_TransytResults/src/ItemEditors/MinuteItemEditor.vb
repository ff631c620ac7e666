' Edits an integer minute count measured from the start time of the current demand set. When the
' unit manager's relative time mode is enabled, values are shown and entered as HH:mm clock times
' and converted to and from minutes using that start time. When the mode is disabled, the raw
' minute count is shown and entered. ApplyValue has no range check: it logs, stores and notifies
' through the base class whenever the value differs.
Namespace ItemEditors
Friend Class MinuteItemEditor
    Inherits DataItemEditor

    Protected _defaultMinutes As Integer = 0
    Protected _minuteItem As DataTypes.InverseIntNode
    Public Overrides ReadOnly Property [DataItem]() As Core.IDataItem
        Get
            Return Me._minuteItem
        End Get
    End Property
    ''' <summary> Current value of DataBuff. </summary>
    Public ReadOnly Property [Value]() As String
        Get
            Return App.Serialization.XmlHelpers.UtilXmlIO.WriteInteger(Me._minuteItem.Value)
        End Get
    End Property
    ''' <summary> Default value from the DataBUff. </summary>
    Public ReadOnly Property DefaultValue() As Integer
        Get
            Return Me._defaultMinutes
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayDefaultValue() As String
        Get
            ' Always the raw minute count, even in relative time mode, converted implicitly to
            ' text.
            Return Me._defaultMinutes
        End Get
    End Property
    Public Overrides ReadOnly Property DisplayValue() As String
        Get
            Dim minutes As Integer = Me._minuteItem.Value

            ' Enabled mode adds the minutes to the start time, so a start of 07:30 and a value of
            ' 45 show "08:15". Any mode other than enabled or disabled shows "ERROR".
            If Me.[DataFile].UnitManager.RelativeTimeMode = DefaultBehaviour.ToggleState.Enabled Then
                Return Format(Me._dataFile.DemandSetManager.CurrentDataSet.StartTime.Value.AddMinutes(minutes), "HH:mm")
            ElseIf Me.[DataFile].UnitManager.RelativeTimeMode = DefaultBehaviour.ToggleState.Disabled Then
                Return minutes
            Else
                Return "ERROR"
            End If

        End Get
    End Property
    Public Overrides ReadOnly Property DisplayRange() As String
        Get
            Return String.Format(Localisation.Translator.Translate("Default: {0}"), Me.DisplayDefaultValue)
        End Get
    End Property
    Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal dataItemIn As DataTypes.InverseIntNode)
        MyBase.New(dataFileIn)
        Me._minuteItem = dataItemIn
        Me._defaultMinutes = App.Serialization.XmlHelpers.UtilXmlIO.ParseInteger(App.Serialization.XmlHelpers.UtilXml.GetIdValue(Me._minuteItem))
    End Sub

    Public Overloads Overrides Function ParseAndSet(ByVal strIn As String, ByVal bIgnoreErrors As Boolean, ByVal bNoAsk As Boolean, ByVal bDoSelectChild As Boolean, Optional ByVal logModeIn As ChangeLogMode = ChangeLogMode.Automatic, Optional ByVal bNeverAllowSetToDefault As Boolean = False) As Boolean

        ' strIn should always be qty stored in standard units.
        If Me.[DataFile].UnitManager.RelativeTimeMode = DefaultBehaviour.ToggleState.Enabled Then
            ' Four digits such as "0815" become "08:15" before CDate parses them.
            If IsNumeric(strIn) And Len(strIn) = 4 Then strIn = String.Format("{0}:{1}", Mid(strIn, 1, 2), Mid(strIn, 3, 2))


            Dim date_Given As DateTime = Now
            Try
                date_Given = CDate(strIn)
            Catch
                ' When errors are ignored, unparseable text returns False without a message and
                ' changes nothing.
                If bIgnoreErrors = True Then Return False
                MsgBox(Localisation.Translator.Translate("This is not a recognised time value.  Please try again."), 48, App.Common.AppHost.ElvitroApplication.ApplicationDisplayName)
                Return False
            End Try

            Dim date_Start As DateTime = Me._dataFile.DemandSetManager.CurrentDataSet.StartTime.Value
            ' A start of 22:00 and an entry of 01:00 on the same date differ by -21 hours. The
            ' correction below adds one day, giving 3 hours, which is stored as 180.
            Dim tspan_Diff As System.TimeSpan = date_Given.Subtract(date_Start)
            ' A clock time more than 12 hours before the start is read as falling after midnight.
            If tspan_Diff.TotalHours < -12 AndAlso tspan_Diff.TotalDays > -1 Then tspan_Diff = tspan_Diff.Add(System.TimeSpan.FromDays(1))
            ' Throw away microsecond precision. Will always be on the minute.
            Dim int_In As Integer = tspan_Diff.TotalMinutes

            ' TotalMinutes is a Double that was converted implicitly to Integer above, so any
            ' fraction is rounded.
            Return Me.ApplyValue(int_In, bIgnoreErrors, bNoAsk, bDoSelectChild, logModeIn)

        ElseIf Me.[DataFile].UnitManager.RelativeTimeMode = DefaultBehaviour.ToggleState.Disabled Then

            Dim int_In As Integer = 0
            Try
                ' CInt rounds decimal text rather than rejecting it, so "1.6" stores 2.
                int_In = CInt(strIn)
            Catch
                If bIgnoreErrors = True Then Return False
                MsgBox(Localisation.Translator.Translate("Please enter a valid integer value."), 48, App.Common.AppHost.ElvitroApplication.ApplicationDisplayName)
                Return False
            End Try

            Return Me.ApplyValue(int_In, bIgnoreErrors, bNoAsk, bDoSelectChild, logModeIn)
        End If
    End Function
    Private Function ApplyValue(ByVal newValue As Integer, ByVal bIgnoreErrors As Boolean, ByVal bNoAsk As Boolean, ByVal bDoSelectChild As Boolean, ByVal logModeIn As ChangeLogMode) As Boolean

        Dim oldValue As Integer = Me._minuteItem.Value

        ' Equal values return True with no logging or notification.
        If oldValue = newValue Then Return True

        ' Need to log before change since only PB cases, i.e. ignore this case.
        Me.OnUserChange(App.Serialization.XmlHelpers.UtilXmlIO.WriteInteger(oldValue), App.Serialization.XmlHelpers.UtilXmlIO.WriteInteger(newValue), bIgnoreErrors, bNoAsk, logModeIn)

        ' -------------
        ' Apply change.
        ' -------------

        Me._minuteItem.Value = newValue

        Me.NotifyValueChanged(App.Serialization.XmlHelpers.UtilXmlIO.WriteInteger(oldValue), App.Serialization.XmlHelpers.UtilXmlIO.WriteInteger(newValue), bIgnoreErrors, bNoAsk)

        Return True

    End Function
    Protected Overrides Sub SetDefaultValue()
        ' The default is applied directly as a minute count, bypassing clock-time parsing.
        Me.ApplyValue(Me.DefaultValue, True, True, True, ChangeLogMode.Automatic)

    End Sub

End Class
End Namespace
