' Edits a date-time item as a clock time shown as HH:mm. ParseAndSet first turns four bare digits
' into that form, then accepts only four- or five-character text with a colon and parses it with
' CDate. ApplyValue logs, stores and notifies through the base class when the value differs. The
' default is parsed from the item's id value in the constructor.
Namespace ItemEditors
Friend Class TimeItemEditor
    Inherits DataItemEditor

    Protected _timeItem As DataTypes.DateTimeNode
    ''' <summary>
    ''' Replaced in the constructor, so this Now value does not survive.
    ''' </summary>
    Protected _defaultTime As DateTime = Now
    Public Overrides ReadOnly Property [DataItem]() As Core.IDataItem
        Get
            Return Me._timeItem
        End Get
    End Property
    ''' <summary> Current value of DataBuff. </summary>
    Public ReadOnly Property [Value]() As String
        Get
            Return App.Serialization.XmlHelpers.UtilXmlIO.WriteDateTime(Me._timeItem.Value)
        End Get
    End Property
    ''' <summary> Default value from the DataBUff. </summary>
    Public ReadOnly Property DefaultValue() As DateTime
        Get
            Return Me._defaultTime
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayDefaultValue() As String
        Get
            ' Returns the default in the HH:mm form that DisplayValue uses.
            Return Format(Me._defaultTime, "HH:mm")
        End Get
    End Property
    Public Overrides ReadOnly Property DisplayValue() As String
        Get
            Return Format(Me._timeItem.Value, "HH:mm")
        End Get
    End Property
    Public Overrides ReadOnly Property DisplayRange() As String
        Get
            Return String.Format(Localisation.Translator.Translate("Default: {0}"), Me.DisplayDefaultValue)
        End Get
    End Property
    Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal dataItemIn As DataTypes.DateTimeNode)
        MyBase.New(dataFileIn)
        Me._timeItem = dataItemIn
        ' CDate throws if the id value is not a date, and construction then fails.
        Me._defaultTime = CDate(App.Serialization.XmlHelpers.UtilXml.GetIdValue(Me._timeItem))
    End Sub

    Public Overloads Overrides Function ParseAndSet(ByVal strIn As String, ByVal bIgnoreErrors As Boolean, ByVal bNoAsk As Boolean, ByVal bDoSelectChild As Boolean, Optional ByVal logModeIn As ChangeLogMode = ChangeLogMode.Automatic, Optional ByVal bNeverAllowSetToDefault As Boolean = False) As Boolean

        ' "0930" becomes "09:30".
        If IsNumeric(strIn) And Len(strIn) = 4 Then strIn = String.Format("{0}:{1}", Mid(strIn, 1, 2), Mid(strIn, 3, 2))

        ' Bad shapes are blanked so that CDate fails on them: "12/05" has a slash, "930" has no
        ' colon, and "09:30:00" is too long. "9:30" and "09:30" pass.
        If strIn.Contains("/") Then strIn = ""
        If strIn.Contains(":") = False Then strIn = ""
        If strIn.Length <> 4 And strIn.Length <> 5 Then strIn = ""

        Dim date_Given As DateTime = Now
        Try
            date_Given = CDate(strIn)
        Catch
            ' When errors are ignored, rejected text returns False without a message.
            If bIgnoreErrors = True Then Return False
            MsgBox(Localisation.Translator.Translate("This is not a recognised time value.  Please try again."), 48, App.Common.AppHost.ElvitroApplication.ApplicationDisplayName)
            Return False
        End Try

        Return Me.ApplyValue(date_Given, bIgnoreErrors, bNoAsk, bDoSelectChild, logModeIn)

    End Function
    Private Function ApplyValue(ByVal newTime As DateTime, ByVal bIgnoreErrors As Boolean, ByVal bNoAsk As Boolean, ByVal bDoSelectChild As Boolean, ByVal logModeIn As ChangeLogMode) As Boolean

        Dim oldTime As DateTime = Me._timeItem.Value

        ' The values are compared as full DateTime values, including the date part that CDate
        ' gives the parsed time.
        If oldTime = newTime Then Return True

        ' Need to log before change since only PB cases, i.e. ignore this case.
        Me.OnUserChange(App.Serialization.XmlHelpers.UtilXmlIO.WriteDateTime(oldTime), App.Serialization.XmlHelpers.UtilXmlIO.WriteDateTime(newTime), bIgnoreErrors, bNoAsk, logModeIn)

        ' -------------
        ' Apply change.
        ' -------------

        Me._timeItem.Value = newTime

        Me.NotifyValueChanged(App.Serialization.XmlHelpers.UtilXmlIO.WriteDateTime(oldTime), App.Serialization.XmlHelpers.UtilXmlIO.WriteDateTime(newTime), bIgnoreErrors, bNoAsk)

        Return True

    End Function
    Protected Overrides Sub SetDefaultValue()
        ' Applies the stored default directly, without the text checks.
        Me.ApplyValue(Me.DefaultValue, True, True, True, ChangeLogMode.Automatic)

    End Sub

End Class
End Namespace
