' Each editor here wraps one typed data item (Boolean, comma-separated list, date, decimal,
' lookup, integer, string) so that all of them can be shown and edited through the shared
' DataItemEditor interface. Each one reads its default value from the item through
' UtilXml.GetIdValue in the constructor, and where the schema gives them it also caches min/max or
' length limits. Display properties turn stored values into text, and DisplayRange builds the hint
' line shown next to the field. Input arrives through ParseAndSet, which converts the text and
' hands it to a private ApplyValue. ApplyValue checks limits and returns True early when nothing
' changed; otherwise it calls OnUserChange while the item still holds the old value, then assigns
' the new value, then calls NotifyValueChanged, always in that order. SetDefaultValue sends the
' cached default through ApplyValue with silent, recordChange and rawValue all True.
Namespace ItemEditors
    ''' <summary>
    ''' Editor for a Boolean item; its default is parsed once from the item's id value and then kept
    ''' for the editor's lifetime.
    ''' </summary>
    Friend Class BooleanFieldEditor
        Inherits DataItemEditor
#Region " Class Members "
        '***************************************************************************************************************
        'Class Members
        '***************************************************************************************************************
        Protected _settingItem As DataTypes.BoolDataItem
        ''' <summary>
        ''' Starts as False and is replaced in the constructor by the parsed id value.
        ''' </summary>
        Protected _defaultFlag As Boolean = False
        Public Overrides ReadOnly Property DataItem() As Core.IDataItem
            Get
                Return _settingItem
            End Get
        End Property
#End Region
#Region " Class Properties "
        '***************************************************************************************************************
        'Class Properties
        '***************************************************************************************************************
        Public ReadOnly Property Value() As Boolean
            Get
                ' Reads the live item, so it reflects any change made through ApplyValue at once.
                Return _settingItem.Value
            End Get
        End Property
        Public ReadOnly Property DefaultValue() As Boolean
            Get
                Return _defaultFlag
            End Get
        End Property
        Public Overrides ReadOnly Property DisplayValue() As String
            Get
                ' The Boolean is converted implicitly to its String form, so this shows
                ' "True"/"False" rather than the translated Yes/No used for the default.
                Return Value
            End Get
        End Property
        Public Overrides ReadOnly Property DisplayDefaultValue() As String
            Get
                ' Only the default is shown as translated Yes/No; the Boolean decides which of the
                ' two keys gets translated.
                If _defaultFlag = False Then
                    Return Localisation.Translator.Translate("No")
                Else
                    Return Localisation.Translator.Translate("Yes")
                End If
            End Get
        End Property
        Public Overrides ReadOnly Property DisplayRange() As String
            Get
                ' The default text from DisplayDefaultValue is the only thing put in the range
                ' hint, because a Boolean has no limits.
                Return String.Format(Localisation.Translator.Translate("Default: {0}"), DisplayDefaultValue)
            End Get
        End Property
#End Region
#Region " Constructor "
        '***************************************************************************************************************
        'Constructor
        '***************************************************************************************************************
        Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal dataItemIn As DataTypes.BoolDataItem)
            MyBase.New(dataFileIn)
            _settingItem = dataItemIn

            ' The id value string is parsed with the shared XML Boolean parser, so it must be in a
            ' form ParseBoolean accepts.
            _defaultFlag = App.Serialization.XmlHelpers.UtilXmlIO.ParseBoolean(App.Serialization.XmlHelpers.UtilXml.GetIdValue(Me._settingItem))
        End Sub
#End Region
#Region " Class Methods "
        '***************************************************************************************************************
        'Class Methods
        '***************************************************************************************************************
        Public Overrides Function ParseAndSet(ByVal text As String, ByVal silent As Boolean, ByVal recordChange As Boolean, ByVal rawValue As Boolean, Optional ByVal changeMode As ChangeLogMode = ChangeLogMode.Automatic, Optional ByVal notifyFlag As Boolean = False) As Boolean
            ' Stays False unless the conversion below succeeds; on failure the method returns
            ' before this value is used.
            Dim bool_Value As Boolean = False

            Try
                ' CBool accepts "True"/"False" in any case and numeric strings, where "0" gives
                ' False and other numbers give True; any other text throws and is caught below.
                bool_Value = CBool(text)
            Catch
                ' With silent True a bad value is rejected without a message box, but False is
                ' still returned so the caller knows nothing was stored.
                If silent = False Then
                    MsgBox(Localisation.Translator.Translate("Invalid value - true/false expected."), MsgBoxStyle.Critical, App.Common.AppHost.ElvitroApplication.ApplicationDisplayName)
                End If

                Return False
            End Try

            ' rawValue is passed on but has no effect on Booleans, because no display-to-stored
            ' conversion exists for this type.
            Return Me.ApplyValue(bool_Value, silent, recordChange, rawValue, changeMode)
        End Function

        ''' <summary>
        ''' Old and new values go to the change hooks as XML Boolean strings, which makes the
        ''' notification format match what the item serialises to.
        ''' </summary>
        Private Function ApplyValue(ByVal newValue As Boolean, ByVal silent As Boolean, ByVal recordChange As Boolean, ByVal rawValue As Boolean, ByVal changeMode As ChangeLogMode) As Boolean
            Dim bool_Value As Boolean = Me._settingItem.Value

            ' An unchanged value returns True without calling OnUserChange or NotifyValueChanged,
            ' so setting the same value twice records nothing.
            If bool_Value = newValue Then Return True

            Dim string_NewValue As String = App.Serialization.XmlHelpers.UtilXmlIO.WriteBoolean(newValue)
            ' Runs before the item is updated, so the hook still sees the old value on the item.
            Me.OnUserChange(App.Serialization.XmlHelpers.UtilXmlIO.WriteBoolean(bool_Value), string_NewValue, silent, recordChange, changeMode)

            ' The value is written and then parsed back, so the stored Boolean is exactly what the
            ' XML form would reload as.
            Me._settingItem.Value = App.Serialization.XmlHelpers.UtilXmlIO.ParseBoolean(string_NewValue)

            ' The last argument is always False here; only StringFieldEditor passes a
            ' caller-supplied notify flag through.
            Me.NotifyValueChanged(App.Serialization.XmlHelpers.UtilXmlIO.WriteBoolean(bool_Value), App.Serialization.XmlHelpers.UtilXmlIO.WriteBoolean(newValue), silent, recordChange, False)
            Return True
        End Function

        Protected Overrides Sub SetDefaultValue()
            ' Resets without prompting; rawValue has no effect for Booleans.
            Me.ApplyValue(Me.DefaultValue, True, True, True, ChangeLogMode.Automatic)
        End Sub
#End Region
    End Class
    ''' <summary>
    ''' Editor for a comma-separated list item, whose entries are numbers clamped to the schema's
    ''' optional min/max before storing.
    ''' </summary>
    Friend Class CsvFieldEditor
        Inherits DataItemEditor
#Region " Class Members "
        '***************************************************************************************************************
        'Class Members
        '***************************************************************************************************************
        Protected _csvItem As Framework.DataModel.Types.MetaCSV
        ''' <summary>
        ''' Default list text, taken as-is from the item's id value.
        ''' </summary>
        Protected _defaultText As String = ""
        ''' <summary>
        ''' These sentinels are overwritten in the constructor by the schema's NumberMin/NumberMax;
        ''' the Present flags decide whether they apply.
        ''' </summary>
        Protected _minValue As Double = -999999
        Protected _hasMinimum As Boolean = False
        Protected _maxValue As Double = 999999
        Protected _hasMaximum As Boolean = False
        Public Overrides ReadOnly Property DataItem() As Core.IDataItem
            Get
                Return _csvItem
            End Get
        End Property
#End Region
#Region " Class Properties "
        '***************************************************************************************************************
        'Class Properties
        '***************************************************************************************************************
        Public ReadOnly Property Value() As String
            Get
                Return _csvItem.Value
            End Get
        End Property
        Public ReadOnly Property DefaultValue() As String
            Get
                Return _defaultText
            End Get
        End Property
        Public ReadOnly Property DisplayMinValue() As Double
            Get
                Return _minValue
            End Get
        End Property
        Public ReadOnly Property DisplayMaxValue() As Double
            Get
                Return _maxValue
            End Get
        End Property
        Public Overrides ReadOnly Property DisplayDefaultValue() As String
            Get
                Return _defaultText
            End Get
        End Property
        Public Overrides ReadOnly Property DisplayValue() As String
            Get
                ' The stored comma-separated text is re-joined with spaces for display, e.g. a
                ' stored "1,2,3" would be shown in its space-joined form.
                Return New App.Utilities.CommaSeparatedList(_csvItem.Value, False).JoinWithSpaces
            End Get
        End Property
        Public Overrides ReadOnly Property DisplayRange() As String
            Get
                Dim string_return As String

                ' Four message layouts cover the four combinations of limits; a side without a
                ' limit is shown as "Infinity". State.Value is appended after each number.
                If _hasMinimum = True And _hasMaximum = True Then
                    string_return = String.Format(Localisation.Translator.Translate("CSV; Range: {0} {1} - {2} {3}; Default: {4} {5}"), DisplayMinValue, State.Value, DisplayMaxValue, State.Value, DisplayDefaultValue, State.Value)
                ElseIf _hasMinimum = True Then
                    string_return = String.Format(Localisation.Translator.Translate("CSV; Range: {0} {1} - Infinity; Default: {2} {3}"), DisplayMinValue, State.Value, DisplayDefaultValue, State.Value)
                ElseIf _hasMaximum = True Then
                    string_return = String.Format(Localisation.Translator.Translate("CSV; Range: Infinity - {0} {1}; Default: {2} {3}"), DisplayMaxValue, State.Value, DisplayDefaultValue, State.Value)
                Else
                    ' Used when the schema sets neither limit, so only the default is shown.
                    string_return = String.Format(Localisation.Translator.Translate("CSV; Default: {0} {1}"), DisplayDefaultValue, State.Value)
                End If

                Return string_return
            End Get
        End Property
#End Region
#Region " Constructor "
        '***************************************************************************************************************
        'Constructor
        '***************************************************************************************************************
        Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal dataItemIn As Framework.DataModel.Types.MetaCSV)
            MyBase.New(dataFileIn)
            _csvItem = dataItemIn
            ' The default is kept as raw text and is not clamped here; clamping happens only when
            ' it goes through ApplyValue in SetDefaultValue.
            _defaultText = App.Serialization.XmlHelpers.UtilXml.GetIdValue(_csvItem)

            _hasMinimum = False
            _hasMaximum = False

            ' The Present flags decide whether the limits are enforced; the bound values are
            ' copied either way.
            _hasMinimum = _csvItem.Schema.NumberMinPresent
            _minValue = _csvItem.Schema.NumberMin

            _hasMaximum = _csvItem.Schema.NumberMaxPresent
            _maxValue = _csvItem.Schema.NumberMax
        End Sub
#End Region
#Region " Class Methods "
        '***************************************************************************************************************
        'Class Methods
        '***************************************************************************************************************
        Public Overrides Function ParseAndSet(ByVal text As String, ByVal silent As Boolean, ByVal recordChange As Boolean, ByVal rawValue As Boolean, Optional ByVal changeMode As ChangeLogMode = ChangeLogMode.Automatic, Optional ByVal notifyFlag As Boolean = False) As Boolean
            ' No parsing happens here; all conversion and clamping is left to ApplyValue, so this
            ' always returns True.
            Return ApplyValue(text, silent, recordChange, rawValue, changeMode)
        End Function

        Private Function ApplyValue(ByVal newText As String, ByVal silent As Boolean, ByVal recordChange As Boolean, ByVal rawValue As Boolean, ByVal changeMode As ChangeLogMode) As Boolean
            ' Each call builds a fresh list, so nothing from earlier input is carried over.
            Dim csvBase As New App.Utilities.CommaSeparatedList(False)

            csvBase.SetFromDelimited(newText)

            ' The bounds are converted with CInt, which rounds half to even, so a schema minimum
            ' of 0.5 becomes 0 and 1.5 becomes 2 before any entry is clamped.
            csvBase.ConvertAndClamp(_hasMinimum, CInt(_minValue), _hasMaximum, CInt(_maxValue))

            ' The normalised text replaces the input, so both the comparison below and the stored
            ' value use the list's own ToString form, not the user's spacing.
            newText = csvBase.ToString

            Dim string_Value As String = _csvItem.Value
            ' Compared as text, so an input that normalises to the current stored string returns
            ' True with no change recorded.
            If string_Value = newText Then Return True

            ' Runs while the item still holds the old text.
            Me.OnUserChange(string_Value, newText, silent, recordChange, changeMode)

            Me._csvItem.Value = newText

            ' Sends the old text and the normalised new text as they are, because the list values
            ' are already strings.
            Me.NotifyValueChanged(string_Value, newText, silent, recordChange, False)
            Return True
        End Function

        Protected Overrides Sub SetDefaultValue()
            ' Sending the default through ApplyValue means it is normalised and clamped the same
            ' way user input is.
            Me.ApplyValue(Me.DefaultValue, True, True, True, ChangeLogMode.Automatic)
        End Sub
#End Region
    End Class
    ''' <summary>
    ''' Editor for a timestamp item, where input is parsed with the VB date conversion and compared
    ''' for exact equality.
    ''' </summary>
    Friend Class DateFieldEditor
        Inherits DataItemEditor
#Region " Class Members "
        '***************************************************************************************************************
        'Class Members
        '***************************************************************************************************************
        Protected _dateItem As DataTypes.TimestampDataItem
        ''' <summary>
        ''' The Now initialiser is replaced in the constructor by the item's id value.
        ''' </summary>
        Protected _defaultDate As Date = Now
        Public Overrides ReadOnly Property DataItem() As Core.IDataItem
            Get
                Return _dateItem
            End Get
        End Property
#End Region
#Region " Class Properties "
        '***************************************************************************************************************
        'Class Properties
        '***************************************************************************************************************
        Public ReadOnly Property Value() As String
            Get
                ' The raw value is given in the XML date-time form, while DisplayValue uses the
                ' implicit Date-to-String conversion.
                Return App.Serialization.XmlHelpers.UtilXmlIO.WriteDateTime(_dateItem.Value)
            End Get
        End Property
        Public ReadOnly Property DefaultValue() As Date
            Get
                Return _defaultDate
            End Get
        End Property
        Public Overrides ReadOnly Property DisplayDefaultValue() As String
            Get
                ' The Date is converted implicitly to String, so the output follows the current
                ' culture's date format.
                Return _defaultDate
            End Get
        End Property
        Public Overrides ReadOnly Property DisplayValue() As String
            Get
                ' Same implicit, culture-dependent conversion as the default, applied to the live
                ' item value.
                Return _dateItem.Value
            End Get
        End Property
        Public Overrides ReadOnly Property DisplayRange() As String
            Get
                Return String.Format(Localisation.Translator.Translate("Default: {0}"), DisplayDefaultValue)
            End Get
        End Property
#End Region
#Region " Constructor "
        '***************************************************************************************************************
        'Constructor
        '***************************************************************************************************************
        Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal dataItemIn As DataTypes.TimestampDataItem)
            MyBase.New(dataFileIn)
            _dateItem = dataItemIn

            ' GetIdValue's result is assigned straight to a Date, so it must convert implicitly or
            ' the constructor throws.
            _defaultDate = App.Serialization.XmlHelpers.UtilXml.GetIdValue(_dateItem)
        End Sub
#End Region
#Region " Class Methods "
        '***************************************************************************************************************
        'Class Methods
        '***************************************************************************************************************
        Public Overrides Function ParseAndSet(ByVal text As String, ByVal silent As Boolean, ByVal recordChange As Boolean, ByVal rawValue As Boolean, Optional ByVal changeMode As ChangeLogMode = ChangeLogMode.Automatic, Optional ByVal notifyFlag As Boolean = False) As Boolean
            ' Stays Now unless CDate succeeds; on failure the method returns False before this
            ' value is used.
            Dim date_Value As Date = Now

            Try
                ' CDate parses with the current culture, so the same text can give different
                ' dates, or fail, on machines with different regional settings.
                date_Value = CDate(text)
            Catch
                If silent = False Then
                    MsgBox(Localisation.Translator.Translate("This is not a recognised date value.  Please try again."), MsgBoxStyle.Exclamation, App.Common.AppHost.ElvitroApplication.ApplicationDisplayName)
                End If

                Return False
            End Try

            ' rawValue is passed on but not used, because dates have no display-to-stored
            ' conversion.
            Return ApplyValue(date_Value, silent, recordChange, rawValue, changeMode)
        End Function

        Private Function ApplyValue(ByVal newDate As Date, ByVal silent As Boolean, ByVal recordChange As Boolean, ByVal rawValue As Boolean, ByVal changeMode As ChangeLogMode) As Boolean
            Dim dateTime_Value As Date = _dateItem.Value

            ' Date equality includes the time part, so a value differing only in seconds still
            ' counts as a change.
            If dateTime_Value = newDate Then Return True

            ' Both values are serialised with WriteDateTime so the hooks get the XML form and not
            ' a culture-formatted string.
            Me.OnUserChange(App.Serialization.XmlHelpers.UtilXmlIO.WriteDateTime(dateTime_Value), App.Serialization.XmlHelpers.UtilXmlIO.WriteDateTime(newDate), silent, recordChange, changeMode)

            Me._dateItem.Value = newDate

            Me.NotifyValueChanged(App.Serialization.XmlHelpers.UtilXmlIO.WriteDateTime(dateTime_Value), App.Serialization.XmlHelpers.UtilXmlIO.WriteDateTime(newDate), silent, recordChange, False)
            Return True
        End Function

        Protected Overrides Sub SetDefaultValue()
            ' The default is the date read from the id value at construction, not the current
            ' time.
            Me.ApplyValue(Me.DefaultValue, True, True, True, ChangeLogMode.Automatic)
        End Sub
#End Region
    End Class
    ''' <summary>
    ''' Editor for a decimal item whose stored value may be in different units from what is shown,
    ''' converted both ways through the schema's ToBaseValue/ToDisplayValue.
    ''' </summary>
    Friend Class DecimalFieldEditor
        Inherits DataItemEditor
#Region " Class Members "
        '***************************************************************************************************************
        'Class Members
        '***************************************************************************************************************
        Protected _numberItem As DataTypes.DoubleField
        ''' <summary>
        ''' The sentinel default and limits are overwritten from the schema and id value in the
        ''' constructor.
        ''' </summary>
        Protected _defaultNumber As Double = -999
        Protected _minNumber As Double = -999999
        Protected _hasMinimum As Boolean = False
        Protected _maxNumber As Double = 999999
        Protected _hasMaximum As Boolean = False
        ''' <summary>
        ''' Starts with the application-wide decimal display format; the constructor replaces it
        ''' only when the schema supplies its own NumberFormat.
        ''' </summary>
        Protected _numberFormat As String = App.Common.AppHost.ElvitroApplication.DecimalPlacesDisplayFormat
        Public Overrides ReadOnly Property DataItem() As Core.IDataItem
            Get
                Return _numberItem
            End Get
        End Property
#End Region
#Region " Class Properties "
        '***************************************************************************************************************
        'Class Properties
        '***************************************************************************************************************
        Public ReadOnly Property Value() As Double
            Get
                Return _numberItem.Value
            End Get
        End Property
        Public ReadOnly Property DefaultValue() As Double
            Get
                Return _defaultNumber
            End Get
        End Property
        Public ReadOnly Property DisplayMinValue() As String
            Get
                ' The limits are stored in base units, so they are converted to display units
                ' before formatting with the field's format.
                Return Me.ToDisplayNumber(_minNumber).ToString(Me._numberFormat)
            End Get
        End Property
        Public ReadOnly Property DisplayMaxValue() As String
            Get
                Return Me.ToDisplayNumber(_maxNumber).ToString(Me._numberFormat)
            End Get
        End Property
        Public Overrides ReadOnly Property DisplayDefaultValue() As String
            Get
                Return Me.ToDisplayNumber(_defaultNumber).ToString(Me._numberFormat)
            End Get
        End Property
        Public Overrides ReadOnly Property DisplayValue() As String
            Get
                ' Uses DisplayFormat and not _numberFormat directly, so hidden flow-type fields
                ' are shown as whole numbers.
                Return Me.ToDisplayNumber(_numberItem.Value).ToString(DisplayFormat)
            End Get
        End Property
        ''' <summary>
        ''' Decides the format for the current value only; the min, max and default texts always use
        ''' _numberFormat.
        ''' </summary>
        Public Overrides ReadOnly Property DisplayFormat() As String
            Get
                ' A whole-number format "0" is used only when both conditions hold: the data file
                ' hides this setting and the schema element type is one of the five listed flow
                ' types.
                If DataFile.IsSettingHidden(_numberItem) = True AndAlso New List(Of String)(New String() {"dt:flow_res", "dt:trafficunit_res", "dt:flow_inp", "dt:flow_veh", "dt:flow_pcu"}).Contains(DataItem.Schema.ElementType) = True Then
                    Return "0"
                Else
                    Return Me._numberFormat
                End If
            End Get
        End Property
        Public Overrides ReadOnly Property DisplayRange() As String
            Get
                If Me._hasMinimum = True And Me._hasMaximum = True Then
                    ' The arguments are strings already formatted with _numberFormat, so the
                    ' {0:0.0} specifiers have no effect and the numbers appear as formatted by
                    ' that property.
                    Return String.Format(Localisation.Translator.Translate("Range: {0:0.0} {1} - {2:0.0} {3}; Default: {4:0.0} {5}"), Me.DisplayMinValue, Me.UnitsSuffix, Me.DisplayMaxValue, Me.UnitsSuffix, Me.DisplayDefaultValue, Me.UnitsSuffix)
                ElseIf Me._hasMinimum = True Then
                    Return String.Format(Localisation.Translator.Translate("Range: {0:0.0} {1} - Infinity; Default: {2:0.0} {3}"), Me.DisplayMinValue, Me.UnitsSuffix, Me.DisplayDefaultValue, Me.UnitsSuffix)
                ElseIf Me._hasMaximum = True Then
                    Return String.Format(Localisation.Translator.Translate("Range: Infinity - {0:0.0} {1}; Default: {2:0.0} {3}"), Me.DisplayMaxValue, Me.UnitsSuffix, Me.DisplayDefaultValue, Me.UnitsSuffix)
                Else
                    Return String.Format(Localisation.Translator.Translate("Default: {0:0.0} {1}"), Me.DisplayDefaultValue, Me.UnitsSuffix)
                End If
            End Get
        End Property
        ''' <summary>
        ''' Gives State.Value as the suffix only when it is shorter than 10 characters; a longer one
        ''' is left out of the range hint.
        ''' </summary>
        Private Function UnitsSuffix() As String
            ' Len of a Nothing string is 0, so an empty state still passes the length test.
            Return If(Len(State.Value) < 10, State.Value, "")
        End Function
#End Region
#Region " Constructor "
        '***************************************************************************************************************
        'Constructor
        '***************************************************************************************************************
        Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal dataItemIn As DataTypes.DoubleField)
            MyBase.New(dataFileIn)

            _numberItem = dataItemIn
            ' The default is parsed in the stored (base) form with the XML double parser, so it is
            ' converted with ToDisplayNumber only when shown.
            _defaultNumber = App.Serialization.XmlHelpers.UtilXmlIO.ParseDouble(App.Serialization.XmlHelpers.UtilXml.GetIdValue(_numberItem))

            _hasMinimum = _numberItem.Schema.NumberMinPresent

            _minNumber = _numberItem.Schema.NumberMin

            _hasMaximum = _numberItem.Schema.NumberMaxPresent

            _maxNumber = _numberItem.Schema.NumberMax

            ' Without NumberFormat in the schema the field keeps the application-wide format set
            ' in the field initialiser.
            If _numberItem.Schema.NumberFormatPresent = True Then
                _numberFormat = _numberItem.Schema.NumberFormat
            End If
        End Sub
#End Region
#Region " Class Methods "
        '***************************************************************************************************************
        'Class Methods
        '***************************************************************************************************************
        Public Overrides Function ParseAndSet(ByVal text As String, ByVal silent As Boolean, ByVal recordChange As Boolean, ByVal rawValue As Boolean, Optional ByVal changeMode As ChangeLogMode = ChangeLogMode.Automatic, Optional ByVal notifyFlag As Boolean = False) As Boolean
            ' Stays 0 unless parsing succeeds; on failure the method returns before this value is
            ' used.
            Dim double_Value As Double = 0

            Try
                ' Raw values are in the invariant XML form, while typed input goes through CDbl,
                ' which follows the current culture's decimal separator.
                If rawValue = True Then
                    double_Value = App.Serialization.XmlHelpers.UtilXmlIO.ParseDouble(text)
                Else
                    ' e.g. "1,5" gives 1.5 under a culture using a comma separator, but under an
                    ' English culture the comma is read as a group separator.
                    double_Value = CDbl(text)
                End If
            Catch
                If silent = False Then
                    MsgBox(Localisation.Translator.Translate("Please enter a valid decimal value."), MsgBoxStyle.Exclamation, App.Common.AppHost.ElvitroApplication.ApplicationDisplayName)
                End If

                Return False
            End Try

            ' The original text is passed along as well, because ApplyValue compares it with the
            ' formatted result to decide whether anything changed.
            Return Me.ApplyValue(text, double_Value, silent, recordChange, rawValue, changeMode)
        End Function
        ''' <summary>
        ''' Works in base units; by the time limits are checked and the value is stored, any
        ''' display-unit input has been converted.
        ''' </summary>
        Private Function ApplyValue(ByVal text As String, ByVal newNumber As Double, ByVal silent As Boolean, ByVal recordChange As Boolean, ByVal rawValue As Boolean, ByVal changeMode As ChangeLogMode) As Boolean
            ' Only user-entered display numbers are converted; raw values and the default are
            ' already in base units.
            If rawValue = False Then
                newNumber = Me.ToStoredNumber(newNumber)
            End If

            ' Silent calls clamp out-of-range values to the nearest limit, while interactive calls
            ' show a message and reject them.
            If silent = True Then
                ' perform validation on min and max values silently, and change newNumber if necessary
                If Me._hasMinimum = True And newNumber < Me._minNumber Then
                    ' e.g. with a minimum of 0, a silent -3 is stored as 0 and still returns True.
                    newNumber = Me._minNumber
                End If

                If Me._hasMaximum = True And newNumber > Me._maxNumber Then
                    newNumber = Me._maxNumber
                End If
            Else
                ' The allowed slack is half a step of the display format, 0.5 for "0", 0.05 for
                ' "0.0" and 0.005 for "0.00"; any other format gets 0.0005.
                Dim double_Accuracy As Double = 0.0005
                If Me._numberFormat = "0.00" Then
                    double_Accuracy = 0.005
                End If
                If Me._numberFormat = "0.0" Then
                    double_Accuracy = 0.05
                End If
                If Me._numberFormat = "0" Then
                    double_Accuracy = 0.5
                End If

                ' The slack is converted from display to base units so that it can be compared
                ' with the base-unit limits.
                Dim double_FloatingError As Double = Me.ToStoredNumber(double_Accuracy)

                ' perform validation on min and max values (with error checking
                If Me._hasMinimum = True And newNumber < Me._minNumber - double_FloatingError Then
                    ' e.g. format "0.0", minimum 10 and identity conversion: 9.96 passes because
                    ' 9.96 is not below 9.95, but 9.94 is rejected here.
                    MsgBox(String.Format(Localisation.Translator.Translate("The value you entered is too low.  Please enter a value greater than or equal to {0} {1}."), Me.DisplayMinValue, State.Value), MsgBoxStyle.Exclamation, My.Application.Info.Title)
                    Return False
                End If

                If Me._hasMaximum = True And newNumber > Me._maxNumber + double_FloatingError Then
                    ' The message shows the limit in display units plus State.Value, while the
                    ' check itself used base units.
                    MsgBox(String.Format(Localisation.Translator.Translate("The value you entered is too high.  Please enter a value less than or equal to {0} {1}."), Me.DisplayMaxValue, State.Value), MsgBoxStyle.Exclamation, My.Application.Info.Title)
                    Return False
                End If
            End If

            ' The current stored number is captured before anything is written, so the change
            ' hooks get the old value.
            Dim double_Value As Double = _numberItem.Value
            ' The new value is formatted the same way DisplayValue formats the current one, so the
            ' two strings can be compared directly.
            Dim string_displayValue As String = Me.ToDisplayNumber(newNumber).ToString(DisplayFormat)
            Dim string_currentDatamodelDisplayValue As String = Me.DisplayValue

            ' Skips the update only when the formatted new value matches both the typed text and
            ' what is shown now. e.g. with "0.00" and a stored 12.3, typing "12.30" is skipped,
            ' but typing "12.3" goes on and writes again. SetDefaultValue passes "" as text, so it
            ' never takes this early return.
            If string_displayValue = text And string_displayValue = string_currentDatamodelDisplayValue Then Return True

            ' Both numbers are sent in base units as XML double strings.
            Me.OnUserChange(App.Serialization.XmlHelpers.UtilXmlIO.WriteDouble(double_Value), App.Serialization.XmlHelpers.UtilXmlIO.WriteDouble(newNumber), silent, recordChange, changeMode)

            Me._numberItem.Value = newNumber

            Me.NotifyValueChanged(App.Serialization.XmlHelpers.UtilXmlIO.WriteDouble(double_Value), App.Serialization.XmlHelpers.UtilXmlIO.WriteDouble(newNumber), silent, recordChange, False)
            Return True
        End Function

        Protected Overrides Sub SetDefaultValue()
            ' Empty text stops the early-return test in ApplyValue from matching, so resetting
            ' always writes the default and calls both change hooks.
            Me.ApplyValue("", Me.DefaultValue, True, True, True, ChangeLogMode.Automatic)
        End Sub
        ''' <summary>
        ''' Overridable so that subclasses can change the unit conversion; by default the item's
        ''' schema converts a display number to base units.
        ''' </summary>
        Protected Overridable Function ToStoredNumber(ByVal number As Double) As Double
            Return DataItem.Schema(_dataFile).ToBaseValue(DataItem, DataFile, number)
        End Function
        ''' <summary>
        ''' The reverse of ToStoredNumber, used by every display property and by ApplyValue's
        ''' comparison.
        ''' </summary>
        Protected Overridable Function ToDisplayNumber(ByVal number As Double) As Double
            Return DataItem.Schema(_dataFile).ToDisplayValue(DataItem, DataFile, number)
        End Function
        Protected Overrides Function FormatForDisplay(ByVal text As String) As String
            ' Parses stored-form text, converts it to display units and appends State.Value with
            ' no space in between.
            Return String.Format("{0}{1}", Me.ToDisplayNumber(App.Serialization.XmlHelpers.UtilXmlIO.ParseDouble(text)).ToString(_numberFormat), State.Value)
        End Function
#End Region
    End Class
    ''' <summary>
    ''' Editor for an enumerated string item: the stored key is shown as its display name and typed
    ''' display names are mapped back to keys.
    ''' </summary>
    Friend Class LookupFieldEditor
        Inherits DataItemEditor
#Region " Class Members "
        '***************************************************************************************************************
        'Class Members
        '***************************************************************************************************************
        Protected _textItem As DataTypes.StringNodeBase
        ''' <summary>
        ''' Holds a stored key, not a display name; DisplayDefaultValue translates it when shown.
        ''' </summary>
        Protected _defaultText As String = ""
        Public Overrides ReadOnly Property DataItem() As Core.IDataItem
            Get
                Return _textItem
            End Get
        End Property
#End Region
#Region " Class Properties "
        '***************************************************************************************************************
        'Class Properties
        '***************************************************************************************************************
        Public ReadOnly Property Value() As String
            Get
                Return _textItem.Value
            End Get
        End Property
        Public ReadOnly Property DefaultValue() As String
            Get
                Return _defaultText
            End Get
        End Property
        Public Overrides ReadOnly Property DisplayDefaultValue() As String
            Get
                ' A default key that is not in the enumeration shows as an empty string.
                Return LookupDisplayName(_defaultText)
            End Get
        End Property
        Public Overrides ReadOnly Property DisplayValue() As String
            Get
                ' The enumeration list is looked up again on each read, so display names follow
                ' any change to the list from GetEnumerationList.
                Return LookupDisplayName(_textItem.Value)
            End Get
        End Property
        Public Overrides ReadOnly Property DisplayRange() As String
            Get
                Return String.Format(Localisation.Translator.Translate("Default: {0}"), DisplayDefaultValue)
            End Get
        End Property
#End Region
#Region " Constructor "
        '***************************************************************************************************************
        'Constructor
        '***************************************************************************************************************
        Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal dataItemIn As DataTypes.StringNodeBase)
            MyBase.New(dataFileIn)
            _textItem = dataItemIn
            ' The default is taken as the stored key from the id value and is not checked against
            ' the enumeration.
            _defaultText = App.Serialization.XmlHelpers.UtilXml.GetIdValue(_textItem)
        End Sub
#End Region
#Region " Class Methods "
        '***************************************************************************************************************
        'Class Methods
        '***************************************************************************************************************
        Public Overrides Function ParseAndSet(ByVal text As String, ByVal silent As Boolean, ByVal recordChange As Boolean, ByVal rawValue As Boolean, Optional ByVal changeMode As ChangeLogMode = ChangeLogMode.Automatic, Optional ByVal notifyFlag As Boolean = False) As Boolean
            ' All mapping and validation is left to ApplyValue.
            Return ApplyValue(text, silent, recordChange, rawValue, changeMode)
        End Function

        Private Function ApplyValue(ByVal newText As String, ByVal silent As Boolean, ByVal recordChange As Boolean, ByVal rawValue As Boolean, ByVal changeMode As ChangeLogMode) As Boolean
            ' Typed text is a display name and is mapped to its stored key; raw text is expected
            ' to be a key already.
            If rawValue = False Then
                newText = Me.ToStoredText(newText)
            End If

            ' An empty result, whether from empty input or from a display name with no match,
            ' becomes the default when silent and is rejected with a message otherwise.
            If silent = True Then
                If newText = "" Then
                    newText = Me.DefaultValue
                End If
            Else
                ' Raw text that is a key missing from the enumeration is not empty, so it passes
                ' this check and is stored unchanged.
                If newText = "" Then
                    MsgBox(Localisation.Translator.Translate("The value you entered is invalid.  Please try again."), MsgBoxStyle.Exclamation, App.Common.AppHost.ElvitroApplication.ApplicationDisplayName)
                    Return False
                End If
            End If

            Dim string_Value As String = Me._textItem.Value

            ' Keys are compared as strings, so re-selecting the current entry returns True with no
            ' change recorded.
            If string_Value = newText Then Return True

            Me.OnUserChange(string_Value, newText, silent, recordChange, changeMode)

            Me._textItem.Value = newText

            Me.NotifyValueChanged(string_Value, newText, silent, recordChange, False)

            Return True
        End Function

        Protected Overrides Sub SetDefaultValue()
            ' rawValue True stops the default key from being treated as a display name.
            Me.ApplyValue(Me.DefaultValue, True, True, True, ChangeLogMode.Automatic)
        End Sub
        ''' <summary>
        ''' Finds the first enumeration item whose display name equals the given text exactly
        ''' (case-sensitive) and returns its key, or "" when nothing matches. If two items share a
        ''' display name, the first in the collection's order wins.
        ''' </summary>
        Protected Overridable Function ToStoredText(ByVal displayName As String) As String
            ' The display-name search runs through every item, because the collection is keyed by
            ' stored value and not by display name.
            Dim matchingItem As SchemaModel.EnumerationItem = DataEditorFields.PresentationRulesProvider.FieldPresentationStyleRules.GetEnumerationList(DataFile, DataItem).Items.Values.Where(Function(item As SchemaModel.EnumerationItem) item.DisplayName = displayName).FirstOrDefault()
            If matchingItem Is Nothing Then Return ""
            Return matchingItem.Item
        End Function
        ''' <summary>
        ''' The reverse of ToStoredText: looks up the stored key directly and returns "" for an
        ''' unknown key instead of throwing.
        ''' </summary>
        Protected Overridable Function LookupDisplayName(ByVal storedText As String) As String
            Dim presentationStyleRules As SchemaModel.Enumeration = DataEditorFields.PresentationRulesProvider.FieldPresentationStyleRules.GetEnumerationList(DataFile, DataItem)
            If presentationStyleRules.Items.ContainsKey(storedText) = False Then Return ""
            Return presentationStyleRules.Items.Item(storedText).DisplayName
        End Function
#End Region
    End Class
    ''' <summary>
    ''' Editor for an integer item with optional schema limits; values are clamped when silent and
    ''' rejected with a message otherwise.
    ''' </summary>
    Friend Class IntegerFieldEditor
        Inherits DataItemEditor
#Region " Class Members "
        '***************************************************************************************************************
        'Class Members
        '***************************************************************************************************************
        Protected _intItem As DataTypes.IntNode
        ''' <summary>
        ''' These sentinels are replaced in the constructor from the schema and the id value.
        ''' </summary>
        Protected _defaultInt As Integer = -999
        Protected _minInt As Integer = -999999
        Protected _hasMinimum As Boolean = False
        Protected _maxInt As Integer = 999999
        Protected _hasMaximum As Boolean = False

#End Region
#Region " Class Properties "
        '***************************************************************************************************************
        'Class Properties
        '***************************************************************************************************************
        Public ReadOnly Overrides Property DataItem() As Core.IDataItem
            Get
                Return _intItem
            End Get
        End Property
        Public ReadOnly Property Value() As Integer
            Get
                Return _intItem.Value
            End Get
        End Property
        Public ReadOnly Property DefaultValue() As Integer
            Get
                Return _defaultInt
            End Get
        End Property
        Public ReadOnly Property DisplayMinValue() As Integer
            Get
                ' Sends the limit through ToDisplayValue, which returns it unchanged unless a
                ' subclass overrides it.
                Return Me.ToDisplayValue(Me._minInt)
            End Get
        End Property
        Public ReadOnly Property DisplayMaxValue() As Integer
            Get
                Return Me.ToDisplayValue(Me._maxInt)
            End Get
        End Property
        Public Overrides ReadOnly Property DisplayDefaultValue() As String
            Get
                ' The Integer is converted implicitly to String for display.
                Return ToDisplayValue(_defaultInt)
            End Get
        End Property
        Public Overrides ReadOnly Property DisplayValue() As String
            Get
                Return ToDisplayValue(_intItem.Value)
            End Get
        End Property
        Public Overrides ReadOnly Property DisplayRange() As String
            Get
                If Me._hasMinimum = True And Me._hasMaximum = True Then
                    ' Uses the same four limit combinations as the decimal editor, with no number
                    ' formatting.
                    Return String.Format(Localisation.Translator.Translate("Range: {0} {1} - {2} {3}; Default: {4} {5}"), Me.DisplayMinValue, Me.UnitsSuffix, Me.DisplayMaxValue, Me.UnitsSuffix, Me.DisplayDefaultValue, Me.UnitsSuffix)
                ElseIf Me._hasMinimum = True Then
                    Return String.Format(Localisation.Translator.Translate("Range: {0} {1} - Infinity; Default: {2} {3}"), Me.DisplayMinValue, Me.UnitsSuffix, Me.DisplayDefaultValue, Me.UnitsSuffix)
                ElseIf Me._hasMaximum = True Then
                    Return String.Format(Localisation.Translator.Translate("Range: Infinity - {0} {1}; Default: {2} {3}"), Me.DisplayMaxValue, Me.UnitsSuffix, Me.DisplayDefaultValue, Me.UnitsSuffix)
                Else
                    Return String.Format(Localisation.Translator.Translate("Default: {0} {1}"), Me.DisplayDefaultValue, Me.UnitsSuffix)
                End If
            End Get
        End Property
        Private Function UnitsSuffix() As String
            ' Only a State.Value shorter than 8 characters is used as the suffix, a tighter limit
            ' than the decimal editor's 10.
            Return If(Len(State.Value) < 8, State.Value, "")
        End Function
#End Region
#Region " Constructor "
        '***************************************************************************************************************
        'Constructor
        '***************************************************************************************************************
        Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal dataItemIn As DataTypes.IntNode)
            MyBase.New(dataFileIn)
            _intItem = dataItemIn
            ' The id value is parsed with the XML integer parser; text it cannot parse makes the
            ' constructor fail.
            _defaultInt = App.Serialization.XmlHelpers.UtilXmlIO.ParseInteger(App.Serialization.XmlHelpers.UtilXml.GetIdValue(_intItem))

            _hasMinimum = _intItem.Schema.NumberMinPresent

            ' The schema limits are Doubles converted with CInt, which rounds half to even, so a
            ' limit of 2.5 becomes 2.
            _minInt = CInt(_intItem.Schema.NumberMin)

            _hasMaximum = _intItem.Schema.NumberMaxPresent

            _maxInt = CInt(_intItem.Schema.NumberMax)
        End Sub
#End Region
#Region " Class Methods "
        '***************************************************************************************************************
        'Class Methods
        '***************************************************************************************************************
        Public Overrides Function ParseAndSet(ByVal text As String, ByVal silent As Boolean, ByVal recordChange As Boolean, ByVal rawValue As Boolean, Optional ByVal changeMode As ChangeLogMode = ChangeLogMode.Automatic, Optional ByVal notifyFlag As Boolean = False) As Boolean
            ' Stays 0 unless parsing succeeds; on failure the method returns before this value is
            ' used.
            Dim int_Value As Integer = 0

            Try
                ' Integer.Parse rejects fractions such as "12.5" and empty text, so either one
                ' gives the whole-number message below.
                int_Value = Integer.Parse(text)
            Catch
                If silent = False Then
                    MsgBox(Localisation.Translator.Translate("Please enter a valid integer value (whole number)."), MsgBoxStyle.Exclamation, App.Common.AppHost.ElvitroApplication.ApplicationDisplayName)
                End If

                Return False
            End Try

            ' rawValue reaches ApplyValue but makes no difference while ToStoredValue returns the
            ' number unchanged.
            Return Me.ApplyValue(int_Value, silent, recordChange, rawValue, changeMode)
        End Function

        Private Function ApplyValue(ByVal newInt As Integer, ByVal silent As Boolean, ByVal recordChange As Boolean, ByVal rawValue As Boolean, ByVal changeMode As ChangeLogMode) As Boolean
            ' Only typed values go through ToStoredValue, so subclasses can convert display values
            ' before the limit checks.
            If rawValue = False Then
                newInt = Me.ToStoredValue(newInt)
            End If

            ' Silent input outside the limits is clamped to them; interactive input gets a message
            ' and False.
            If silent = True Then
                ' perform validation on min and max values silently, and change newInt if necessary
                If Me._hasMinimum = True And newInt < Me._minInt Then
                    newInt = Me._minInt
                End If

                If Me._hasMaximum = True And newInt > Me._maxInt Then
                    newInt = Me._maxInt
                End If
            Else
                ' perform validation on min and max values (with error checking
                If Me._hasMinimum = True And newInt < Me._minInt Then
                    ' The message shows the stored minimum and not DisplayMinValue, so a subclass
                    ' that converts units would show it unconverted here.
                    MsgBox(String.Format(Localisation.Translator.Translate("The value you entered is too low.  Please enter a value greater than or equal to {0}."), Me._minInt), MsgBoxStyle.Exclamation, My.Application.Info.Title)
                    Return False
                End If

                If Me._hasMaximum = True And newInt > Me._maxInt Then
                    MsgBox(String.Format(Localisation.Translator.Translate("The value you entered is too high.  Please enter a value less than or equal to {0}."), Me._maxInt), MsgBoxStyle.Exclamation, My.Application.Info.Title)
                    Return False
                End If
            End If

            Dim int_Value As Integer = _intItem.Value

            ' An unchanged value returns True without calling either change hook.
            If int_Value = newInt Then Return True

            ' Old and new values go to OnUserChange as XML integer strings while the item still
            ' holds the old one.
            Me.OnUserChange(App.Serialization.XmlHelpers.UtilXmlIO.WriteInteger(int_Value), App.Serialization.XmlHelpers.UtilXmlIO.WriteInteger(newInt), silent, recordChange, changeMode)

            Me._intItem.Value = newInt

            Me.NotifyValueChanged(App.Serialization.XmlHelpers.UtilXmlIO.WriteInteger(int_Value), App.Serialization.XmlHelpers.UtilXmlIO.WriteInteger(newInt), silent, recordChange, False)
            Return True
        End Function

        Protected Overrides Sub SetDefaultValue()
            ' The default is clamped to the limits if it lies outside them.
            Me.ApplyValue(Me.DefaultValue, True, True, True, ChangeLogMode.Automatic)
        End Sub
        ''' <summary>
        ''' Hook for subclasses to convert a display integer to its stored form; this class leaves
        ''' it unchanged.
        ''' </summary>
        Protected Overridable Function ToStoredValue(ByVal number As Integer) As Integer
            Return number
        End Function
        ''' <summary>
        ''' The reverse hook, used by DisplayValue, DisplayDefaultValue and the displayed limits.
        ''' </summary>
        Protected Overridable Function ToDisplayValue(ByVal number As Integer) As Integer
            Return number
        End Function
#End Region
    End Class
    ''' <summary>
    ''' Editor for a free-text item with optional length limits; it is the only editor here that
    ''' passes the caller's notifyFlag on to NotifyValueChanged.
    ''' </summary>
    Friend Class StringFieldEditor
        Inherits DataItemEditor
#Region " Class Members "
        '***************************************************************************************************************
        'Class Members
        '***************************************************************************************************************
        Protected _stringItem As Framework.DataModel.Types.MetaString
        ''' <summary>
        ''' Default text from the id value; it also replaces input that is too short when silent.
        ''' </summary>
        Protected _defaultString As String = ""
        Protected _minLength As Integer = 0
        Protected _hasMinLength As Boolean = False
        Protected _maxLength As Integer = 999999
        Protected _hasMaxLength As Boolean = False
        ''' <summary>
        ''' Read from the schema for callers to choose a multi-line input; ApplyValue does not use
        ''' it.
        ''' </summary>
        Protected _multiLine As Boolean = False
        Public Overrides ReadOnly Property DataItem() As Core.IDataItem
            Get
                Return _stringItem
            End Get
        End Property
        Public ReadOnly Property Value() As String
            Get
                Return _stringItem.Value
            End Get
        End Property
        Public ReadOnly Property DefaultValue() As String
            Get
                Return _defaultString
            End Get
        End Property
        Public ReadOnly Property MultiLine() As Boolean
            Get
                Return _multiLine
            End Get
        End Property
        Public ReadOnly Property DisplayMinLength() As Integer
            Get
                Return _minLength
            End Get
        End Property
        Public ReadOnly Property DisplayMaxLength() As Integer
            Get
                Return _maxLength
            End Get
        End Property
        Public Overrides ReadOnly Property DisplayDefaultValue() As String
            Get
                Return _defaultString
            End Get
        End Property
        Public Overrides ReadOnly Property DisplayValue() As String
            Get
                ' The stored text is shown unchanged, with no conversion or formatting.
                Return _stringItem.Value
            End Get
        End Property
        Public Overrides ReadOnly Property DisplayRange() As String
            Get
                ' An empty default gives an empty range hint instead of a "Default:" line with
                ' nothing after it.
                If DisplayDefaultValue = "" Then
                    Return ""
                Else
                    Return String.Format(Localisation.Translator.Translate("Default: {0}"), DisplayDefaultValue)
                End If
            End Get
        End Property
#End Region
#Region " Constructor "
        '***************************************************************************************************************
        'Constructor
        '***************************************************************************************************************
        Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile, ByVal dataItemIn As Framework.DataModel.Types.MetaString)
            MyBase.New(dataFileIn)

            _stringItem = dataItemIn
            ' The default is kept as-is and not checked against the length limits until it goes
            ' through ApplyValue.
            _defaultString = App.Serialization.XmlHelpers.UtilXml.GetIdValue(_stringItem)

            _hasMinLength = False
            _hasMaxLength = False

            ' The Present flags set here decide whether the copied lengths are enforced at all.
            _hasMinLength = _stringItem.Schema.StringMinLengthPresent
            _minLength = _stringItem.Schema.StringMinLength

            _hasMaxLength = _stringItem.Schema.StringMaxLengthPresent
            _maxLength = _stringItem.Schema.StringMaxLength

            _multiLine = _stringItem.Schema.StringMultiline
        End Sub
#End Region
#Region " Class Methods "
        '***************************************************************************************************************
        'Class Methods
        '***************************************************************************************************************
        Public Overrides Function ParseAndSet(ByVal text As String, ByVal silent As Boolean, ByVal recordChange As Boolean, ByVal rawValue As Boolean, Optional ByVal changeMode As ChangeLogMode = ChangeLogMode.Automatic, Optional ByVal notifyFlag As Boolean = False) As Boolean
            ' No parsing is needed, so the text and the notify flag go straight to ApplyValue.
            Return ApplyValue(text, silent, recordChange, rawValue, changeMode, notifyFlag)
        End Function

        ''' <summary>
        ''' Silent input is corrected (too short becomes the default, too long is cut), while
        ''' interactive input that breaks a limit is rejected with a message.
        ''' </summary>
        Private Function ApplyValue(ByVal newText As String, ByVal silent As Boolean, ByVal recordChange As Boolean, ByVal rawValue As Boolean, ByVal changeMode As ChangeLogMode, ByVal notifyFlag As Boolean) As Boolean
            ' newText is used without a Nothing check, so a Nothing input together with any active
            ' length limit throws on .Length.
            If silent = True Then
                If Me._hasMinLength = True And newText.Length < Me._minLength Then
                    ' The replacing default is then run through the maximum check as well, so a
                    ' default longer than the maximum gets cut too.
                    newText = Me._defaultString
                End If

                If Me._hasMaxLength = True And newText.Length > Me._maxLength Then
                    ' e.g. with a maximum of 5, silent "abcdefg" is stored as "abcde".
                    newText = newText.Substring(0, Me._maxLength)
                End If
            Else
                ' The text length must be at least the minimum; a length equal to the minimum
                ' passes.
                If Me._hasMinLength = True And newText.Length < Me._minLength Then
                    MsgBox(String.Format(Localisation.Translator.Translate("Please enter a string of at least {0} characters. "), Me._minLength), MsgBoxStyle.Exclamation, App.Common.AppHost.ElvitroApplication.ApplicationDisplayName)
                    Return False
                End If

                If Me._hasMaxLength = True And newText.Length > Me._maxLength Then
                    ' A length equal to the maximum passes, even though the message says "less
                    ' than".
                    MsgBox(String.Format(Localisation.Translator.Translate("Please enter a string of less than {0} characters. "), Me._maxLength), MsgBoxStyle.Exclamation, App.Common.AppHost.ElvitroApplication.ApplicationDisplayName)
                    Return False
                End If
            End If

            Dim string_Value As String = _stringItem.Value

            ' Compared as exact strings, so a difference only in case still counts as a change.
            If string_Value = newText Then Return True

            Me.OnUserChange(string_Value, newText, silent, recordChange, changeMode)

            _stringItem.Value = newText

            ' Unlike the other editors, the caller's notifyFlag is passed on instead of a fixed
            ' False.
            Me.NotifyValueChanged(string_Value, newText, silent, recordChange, notifyFlag)
            Return True
        End Function

        Protected Overrides Sub SetDefaultValue()
            ' Resets silently, so a default that breaks a length limit is corrected by the silent
            ' rules above rather than rejected.
            Me.ApplyValue(Me.DefaultValue, True, True, True, ChangeLogMode.Automatic, False)
        End Sub
#End Region
    End Class
End Namespace
