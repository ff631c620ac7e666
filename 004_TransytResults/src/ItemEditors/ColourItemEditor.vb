Namespace ItemEditors
''' <summary>
''' Editor for a ColourDataItem. The default is read once in the constructor, so DefaultValue and
''' DisplayRange keep showing that value for the life of this editor.
''' </summary>
Friend Class ColourItemEditor
    Inherits DataItemEditor

    Protected _dataItem As DataTypes.ColourDataItem
    ''' <summary> Stores the default value at the time this object was constructed. </summary>
    Protected _defaultColour As App.Utilities.Colour
    Public Overrides ReadOnly Property [DataItem]() As Core.IDataItem
        Get
            Return _dataItem
        End Get
    End Property
    Public ReadOnly Property [Value]() As App.Utilities.Colour
        Get
            Return _dataItem.[Value]
        End Get
    End Property
    ''' <summary> Default value from the DataBUff. </summary>
    Public ReadOnly Property DefaultValue() As App.Utilities.Colour
        Get
            Return _defaultColour
        End Get
    End Property
    Public Overrides ReadOnly Property DisplayValue() As String
        Get
            Return App.Serialization.XmlHelpers.UtilXmlIO.ConvertColourToString(_dataItem.Value)
        End Get
    End Property
    Public Overrides ReadOnly Property DisplayDefaultValue() As String
        Get
            Return App.Serialization.XmlHelpers.UtilXmlIO.ConvertColourToString(_defaultColour)
        End Get
    End Property
    Public Overrides ReadOnly Property DisplayRange() As String
        Get
            Return String.Format(Localisation.Translator.Translate("Range: Colour"), DisplayDefaultValue)
        End Get
    End Property
    Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal dataItemIn As DataTypes.ColourDataItem)
        MyBase.New(dataFileIn)
        _dataItem = dataItemIn
        _defaultColour = App.Serialization.XmlHelpers.UtilXmlIO.ConvertStringToColour(App.Serialization.XmlHelpers.UtilXml.GetIdValue(_dataItem))
    End Sub
    ''' <summary>
    ''' Text that ConvertStringToColour cannot turn into a colour changes nothing and returns False. The message
    ''' box appears only when bIgnoreErrors is False.
    ''' </summary>
    Public Overloads Overrides Function ParseAndSet(ByVal strIn As String, ByVal bIgnoreErrors As Boolean, ByVal bNoAsk As Boolean, ByVal bDoSelectChild As Boolean, Optional ByVal logModeIn As ChangeLogMode = ChangeLogMode.Automatic, Optional ByVal bNeverAllowSetToDefault As Boolean = False) As Boolean
        Dim colourNew As App.Utilities.Colour
        Try
            colourNew = App.Serialization.XmlHelpers.UtilXmlIO.ConvertStringToColour(strIn)

        Catch

            If Not bIgnoreErrors Then
                MsgBox(Localisation.Translator.Translate("Invalid colour."), MsgBoxStyle.Critical, App.Common.AppHost.ElvitroApplication.ApplicationDisplayName)
            End If

            Return False

        End Try

        Return Me.ApplyValue(colourNew, bIgnoreErrors, bNoAsk, bDoSelectChild, logModeIn)

    End Function
    Private Function ApplyValue(ByVal colourNew As App.Utilities.Colour, ByVal bIgnoreErrors As Boolean, ByVal bNoAsk As Boolean, ByVal bDoSelectChild As Boolean, ByVal logModeIn As ChangeLogMode) As Boolean

        Dim cOld As App.Utilities.Colour = _dataItem.[Value]
        Dim strOld As String = App.Serialization.XmlHelpers.UtilXmlIO.ConvertColourToString(cOld)
        Dim strNew As String = App.Serialization.XmlHelpers.UtilXmlIO.ConvertColourToString(colourNew)

        ' The two colours are compared by their ConvertColourToString text, not as Colour values. Two colours
        ' that give the same text count as no change: nothing is logged or notified, and True is
        ' returned.
        If strOld = strNew Then Return True

        ' Need to log before change since only PB cases, i.e. ignore this case.

        Me.OnUserChange(App.Serialization.XmlHelpers.UtilXmlIO.ConvertColourToString(cOld), strNew, bIgnoreErrors, bNoAsk, logModeIn)

        ' -------------
        ' Apply change.
        ' -------------

        _dataItem.Value = colourNew

        ' OnUserChange runs before the assignment and NotifyValueChanged after it. Keep this order
        ' so the rule registry sees the pre-change hook with the old value still stored and the
        ' post-change hook with the new one.
        Me.NotifyValueChanged(App.Serialization.XmlHelpers.UtilXmlIO.ConvertColourToString(cOld), App.Serialization.XmlHelpers.UtilXmlIO.ConvertColourToString(colourNew), bIgnoreErrors, bNoAsk)

        Return True

    End Function
    Protected Overrides Sub SetDefaultValue()
        ' Both flags are True with Automatic, so OnUserChange resolves the log mode to
        ' LogAndDisplay.
        Me.ApplyValue(Me.DefaultValue, True, True, True, ChangeLogMode.Automatic)
    End Sub
End Class
End Namespace
