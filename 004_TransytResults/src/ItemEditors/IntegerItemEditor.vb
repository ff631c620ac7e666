' Edits a whole-number item whose default comes from the item's id value and whose optional limits
' come from its schema. ParseAndSet turns text into an integer, using -1 for empty text.
' ApplyValue converts that integer to stored units through ToStoredValue, then clamps it to the
' limits or rejects it with a message, then logs, stores and notifies through the base class.
' Display goes the other way through ToDisplayValue, and negative stored values are shown blank.
' Subclasses change the unit conversion by overriding those two hooks.
Namespace ItemEditors
Friend Class IntegerItemEditor
    Inherits DataItemEditor

    Protected _integerItem As DataTypes.IntValueNode
    ''' <summary>
    ''' The constructor assigns this field and each limit field below from the item and its schema,
    ''' so none of these initial values survives construction.
    ''' </summary>
    Protected _defaultInteger As Integer = -999
    Protected _minimumValue As Integer = -999999
    Protected _hasMinimum As Boolean = False
    Protected _maximumValue As Integer = 999999
    Protected _hasMaximum As Boolean = False
    Public Overrides ReadOnly Property [DataItem]() As Core.IDataItem
        Get
            Return Me._integerItem
        End Get
    End Property
    Public ReadOnly Property [Value]() As Integer
        Get
            Return Me._integerItem.Value
        End Get
    End Property
    Public ReadOnly Property DefaultValue() As Integer
        Get
            Return Me._defaultInteger
        End Get
    End Property

    Public ReadOnly Property DisplayMinValue() As Integer
        Get
            Return Me.ToDisplayValue(Me._minimumValue)
        End Get
    End Property
    Public ReadOnly Property DisplayMaxValue() As Integer
        Get
            Return Me.ToDisplayValue(Me._maximumValue)
        End Get
    End Property
    Public Overrides ReadOnly Property DisplayDefaultValue() As String
        Get
            Return Me.ToDisplayValue(Me._defaultInteger)
        End Get
    End Property
    Public Overrides ReadOnly Property DisplayValue() As String
        Get
            ' Negative values are shown as empty text, matching the -1 that ParseAndSet stores for
            ' empty input; zero is shown as "0".
            If Me._integerItem.Value >= 0 Then
                Return Me.ToDisplayValue(Me._integerItem.Value)
            Else
                Return ""
            End If
        End Get
    End Property
    Public Overrides ReadOnly Property DisplayRange() As String
        Get
            ' There are four forms, depending on which limits exist. For example, a minimum of 0,
            ' a maximum of 60, a default of 5 and units "s" give "Range: 0 s - 60 s; Default: 5 s"
            ' with the untranslated pattern. Limits and default pass through ToDisplayValue.
            If Me._hasMinimum = True And Me._hasMaximum = True Then
                Return String.Format(Localisation.Translator.Translate("Range: {0} {1} - {2} {3}; Default: {4} {5}"), Me.DisplayMinValue, Me.UnitsText, Me.DisplayMaxValue, Me.UnitsText, Me.DisplayDefaultValue, Me.UnitsText)
            ElseIf Me._hasMinimum = True And Me._hasMaximum = False Then
                Return String.Format(Localisation.Translator.Translate("Range: {0} {1} - Infinity; Default: {2} {3}"), Me.DisplayMinValue, Me.UnitsText, Me.DisplayDefaultValue, Me.UnitsText)
            ElseIf Me._hasMinimum = False And Me._hasMaximum = True Then
                Return String.Format(Localisation.Translator.Translate("Range: Infinity - {0} {1}; Default: {2} {3}"), Me.DisplayMaxValue, Me.UnitsText, Me.DisplayDefaultValue, Me.UnitsText)
            Else
                Return String.Format(Localisation.Translator.Translate("Default: {0} {1}"), Me.DisplayDefaultValue, Me.UnitsText)
            End If

        End Get
    End Property
    Private Function UnitsText() As String
        ' Unit text of 8 or more characters is left out of the range text: "veh/h" is kept,
        ' "pcu/hour" is not.
        If Len(Me.State.Value) < 8 Then
            Return Me.State.Value
        Else
            Return ""
        End If
    End Function
    Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal dataItemIn As DataTypes.IntValueNode)

        MyBase.New(dataFileIn)
        Me._integerItem = dataItemIn
        ' The default is read from the item's id value once, here.
        Me._defaultInteger = App.Serialization.XmlHelpers.UtilXmlIO.ParseInteger(App.Serialization.XmlHelpers.UtilXml.GetIdValue(Me._integerItem))

        ' Low limit on data.
        Me._hasMinimum = False
        Me._hasMaximum = False
        Me._hasMinimum = Me._integerItem.Schema.NumberMinPresent
        Me._minimumValue = Me._integerItem.Schema.NumberMin
        ' High limit on data.
        Me._hasMaximum = Me._integerItem.Schema.NumberMaxPresent
        Me._maximumValue = Me._integerItem.Schema.NumberMax

    End Sub

    Public Overloads Overrides Function ParseAndSet(ByVal strIn As String, ByVal bIgnoreErrors As Boolean, ByVal bNoAsk As Boolean, ByVal bDoSelectChild As Boolean, Optional ByVal logModeIn As ChangeLogMode = ChangeLogMode.Automatic, Optional ByVal bNeverAllowSetToDefault As Boolean = False) As Boolean

        ' -1 stands for empty text, and also for unparseable text when errors are ignored.
        Dim int_In As Integer = -1

        If strIn <> "" Then
            Try
                ' Integer.Parse rejects decimals such as "1.5" and values beyond the Integer
                ' range.
                int_In = Integer.Parse(strIn)
            Catch ex As Exception

                If bIgnoreErrors = False Then
                    MsgBox(Localisation.Translator.Translate("Please enter a valid integer value (whole number)."), 48, App.Common.AppHost.ElvitroApplication.ApplicationDisplayName)
                    Return False
                Else
                    ' When errors are ignored, bad text is applied as -1, which ApplyValue then
                    ' raises to the minimum if one exists; with a minimum of 0, "abc" stores 0.
                    Return Me.ApplyValue(-1, bIgnoreErrors, bNoAsk, bDoSelectChild, logModeIn)
                End If

            End Try

            Return Me.ApplyValue(int_In, bIgnoreErrors, bNoAsk, bDoSelectChild, logModeIn)

        Else

            Return Me.ApplyValue(-1, bIgnoreErrors, bNoAsk, bDoSelectChild, logModeIn)

        End If

    End Function
    Private Function ApplyValue(ByVal newValue As Integer, ByVal bIgnoreErrors As Boolean, ByVal bNoAsk As Boolean, ByVal bDoSelectChild As Boolean, ByVal logModeIn As ChangeLogMode) As Boolean

        ' With bDoSelectChild True the value is used as given; SetDefaultValue passes True, so the
        ' default is not converted.
        If bDoSelectChild = False Then
            newValue = Me.ToStoredValue(newValue)
        End If

        ' Limits are checked after conversion, so they apply to stored values. When errors are
        ' ignored the value is clamped without a message; otherwise an out-of-range value shows a
        ' message and is rejected with nothing changed.
        If bIgnoreErrors Then

            ' Try and go with the values specified
            ' -------------------------------------

            If Me._hasMinimum = True And newValue < Me._minimumValue Then newValue = Me._minimumValue
            If Me._hasMaximum = True And newValue > Me._maximumValue Then newValue = Me._maximumValue
        Else

            ' Check new values for validity
            ' ------------------------------

            If Me._hasMinimum = True And newValue < Me._minimumValue Then
                ' The message shows the stored limit, not the DisplayMinValue form.
                MsgBox(String.Format(Localisation.Translator.Translate("The value you entered is too low.  Please enter a value greater than or equal to {0}."), Me._minimumValue), 48, My.Application.Info.Title)
                Return False
            End If
            If Me._hasMaximum = True And newValue > Me._maximumValue Then
                MsgBox(String.Format(Localisation.Translator.Translate("The value you entered is too high.  Please enter a value less than or equal to {0}."), Me._maximumValue), 48, My.Application.Info.Title)
                Return False
            End If

        End If

        Dim oldValue As Integer = Me._integerItem.Value

        ' An unchanged value returns True without logging or notification.
        If oldValue = newValue Then Return True

        ' Need to log before change since only PB cases, i.e. ignore this case.
        Me.OnUserChange(App.Serialization.XmlHelpers.UtilXmlIO.WriteInteger(oldValue), App.Serialization.XmlHelpers.UtilXmlIO.WriteInteger(newValue), bIgnoreErrors, bNoAsk, logModeIn)

        ' -------------
        ' Apply change.
        ' -------------

        Me._integerItem.Value = newValue

        Me.NotifyValueChanged(App.Serialization.XmlHelpers.UtilXmlIO.WriteInteger(oldValue), App.Serialization.XmlHelpers.UtilXmlIO.WriteInteger(newValue), bIgnoreErrors, bNoAsk)

        Return True

    End Function
    ''' <summary>
    ''' With both flags True, an out-of-range default is clamped, logging resolves to LogAndDisplay,
    ''' and OnDataChanged is not raised.
    ''' </summary>
    Protected Overrides Sub SetDefaultValue()
        Me.ApplyValue(Me.DefaultValue, True, True, True, ChangeLogMode.Automatic)

    End Sub
    ''' <summary>
    ''' Identity here. It is applied to parsed input unless bDoSelectChild is True, while
    ''' ToDisplayValue is applied to the value, the limits and the default for display.
    ''' </summary>
    Protected Overridable Function ToStoredValue(ByVal value As Integer) As Integer
        Return value
    End Function
    Protected Overridable Function ToDisplayValue(ByVal value As Integer) As Integer
        Return value
    End Function

End Class
End Namespace
