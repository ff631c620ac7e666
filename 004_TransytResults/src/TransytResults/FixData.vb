' Keeps seven enumerated settings as schema-backed string nodes, converting each between an enum
' member and a fixed text spelling for XML loading and saving and for the base class's
' string-based ReadValue and WriteValue. Every class has the same shape: a private _value field, a
' Value property that checks the member is defined and raises DataChangedEvent with the old and
' new values, paired shared Format and Parse functions that throw on anything outside their table,
' and a numbered LoadFromXml with a SaveToXml that read or write the InnerText of the child
' element named by the schema node. Loading writes the field directly, so it raises no event,
' while WriteValue goes through the property and does. Six of the classes sit in TransytResults
' and MetaEnumerationOptimisationType sits in TRANSYTDataModel.TRANSYTData. The integer values of
' all seven enums are distinct.
Imports System.Xml
Imports Core
Imports SchemaModel
Imports DataTypes

#Region "enumerations"


#Region " fixing-enum-fix"
Namespace TransytResults
    ''' <summary>
    ''' Holds one RandomMode choice as a string node; the enum is kept in memory and only its text
    ''' spelling reaches the XML.
    ''' </summary>
    Public Class RandomModeSetting
        Inherits StringNodeBase

        ''' <summary>
        ''' Starts at 0, which matches no RandomMode member, so FormatRandomMode, and with it
        ''' ReadValue and SaveToXml, throws until a value is loaded or set.
        ''' </summary>
        Private _value As RandomMode

        ''' <summary>
        ''' Raised only from the Value setter and never by LoadFromXml22, so listeners do not hear
        ''' about values read from a file.
        ''' </summary>
        Public Event DataChangedEvent As RandomModeChangedHandler

        Public Property Value As RandomMode
            Get
                Return Me._value
            End Get
            Set(value As RandomMode)
                ' Rejects integers cast into the enum that name no member: CType(22, RandomMode)
                ' throws here because the defined values run from 23 to 28. The exception is a
                ' plain Exception, so a caller has to catch Exception itself.
                If [Enum].IsDefined(GetType(RandomMode), value) = False Then
                    Throw New Exception("This in the wrong type!")
                Else
                    ' The event fires before the field is updated, so a handler that reads Value
                    ' still sees the old member. Going from Automatic to Uniform passes old
                    ' Automatic and new Uniform. Assigning the current value raises nothing, and
                    ' on a first assignment the old value passed is 0.
                    If Me._value.Equals(value) = False Then
                        RaiseEvent DataChangedEvent(Me, New ValueChange(Of RandomMode)(Me._value, value))
                    End If
                    Me._value = value
                End If
            End Set
        End Property

        Public Sub New(parentIn As IModelObject, schemaNameIn As String)
            MyBase.New(parentIn, schemaNameIn)
        End Sub

        Public Sub New(parentIn As IModelObject, schemaIn As SchemaElement)
            MyBase.New(parentIn, schemaIn)
        End Sub

        ''' <summary>
        ''' Stores the parsed mode straight into the field, skipping the setter's check and the
        ''' change event. If parentNode has no child matching the schema node's name,
        ''' SelectSingleNode returns Nothing and reading InnerText throws a NullReferenceException.
        ''' </summary>
        Public Sub LoadFromXml22(parentNode As XmlNode)
            Me._value = ParseRandomMode(parentNode.SelectSingleNode(Me._schemaNode.Name).InnerText)
        End Sub

        ''' <summary>
        ''' Overwrites the text of an existing child element and does not create one, so the same
        ''' missing-child failure applies when saving.
        ''' </summary>
        Public Overloads Sub SaveToXml(parentNode As XmlNode)
            parentNode.SelectSingleNode(Me._schemaNode.Name).InnerText = FormatRandomMode(Me._value)
        End Sub

        ''' <summary>
        ''' Each spelling here must stay identical to its case in ParseRandomMode, or a saved value
        ''' will fail to load back as the same member.
        ''' </summary>
        Public Shared Function FormatRandomMode(mode As RandomMode) As String
            Dim result As String
            Select Case mode
                Case RandomMode.Automatic
                    result = "Automatic"
                Case RandomMode.Uniform
                    result = "Uniform"
                Case RandomMode.Random
                    result = "Random"
                Case RandomMode.ForceToAutomatic
                    result = "ForceToAutomatic"
                Case RandomMode.ForceToUniform
                    result = "ForceToUniform"
                Case RandomMode.ForceToRandom
                    result = "ForceToRandom"
                Case Else
                    Throw New Exception("TypeOfRandomParameter")
            End Select
            Return result
        End Function

        ''' <summary>
        ''' Text matching none of the six spellings throws rather than falling back to a default.
        ''' That includes an empty string and a spelling padded with spaces.
        ''' </summary>
        Public Shared Function ParseRandomMode(text As String) As RandomMode
            Dim result As RandomMode
            Select Case text
                Case "Automatic"
                    result = RandomMode.Automatic
                Case "Uniform"
                    result = RandomMode.Uniform
                Case "Random"
                    result = RandomMode.Random
                Case "ForceToAutomatic"
                    result = RandomMode.ForceToAutomatic
                Case "ForceToUniform"
                    result = RandomMode.ForceToUniform
                Case "ForceToRandom"
                    result = RandomMode.ForceToRandom
                Case Else
                    Throw New Exception("TypeOfRandomParameter")
            End Select
            Return result
        End Function

        ''' <summary>
        ''' Routes the base class's string read through the Value property and FormatRandomMode, so
        ''' it throws while the field still holds 0.
        ''' </summary>
        Protected Overrides Function ReadValue() As String
            Return FormatRandomMode(Me.Value)
        End Function

        ''' <summary>
        ''' Unlike LoadFromXml22, this goes through the Value setter, so a parsed value that differs
        ''' from the current one raises DataChangedEvent.
        ''' </summary>
        Protected Overrides Sub WriteValue(text As String)
            Me.Value = ParseRandomMode(text)
        End Sub

        ''' <summary>
        ''' The setter passes a ValueChange of the enum type as the IDataChangeArgs, together with
        ''' this node as the item.
        ''' </summary>
        Public Delegate Sub RandomModeChangedHandler(item As IHierarchyNode, eventArgs As IDataChangeArgs)

        ''' <summary>
        ''' The numbers do not start at zero and do not overlap those of the other enums in this
        ''' file. Only the text form is persisted, so renumbering would not affect saved files.
        ''' </summary>
        Public Enum RandomMode As Integer
            Automatic = 23
            Uniform = 24
            Random = 25
            ForceToAutomatic = 26
            ForceToUniform = 27
            ForceToRandom = 28
        End Enum
    End Class
End Namespace
#End Region

#Region " fixing-enum-fix"
Namespace TransytResults
    ''' <summary>
    ''' Follows the same pattern as RandomModeSetting for a three-way DispersionType choice.
    ''' </summary>
    Public Class DispersionSetting
        Inherits StringNodeBase

        ''' <summary>
        ''' The default 0 is not a defined member, because the members are 29 to 31, so formatting
        ''' throws until a value is assigned.
        ''' </summary>
        Private _value As DispersionType

        Public Event DataChangedEvent As DispersionChangedHandler

        Public Property Value As DispersionType
            Get
                Return Me._value
            End Get
            Set(value As DispersionType)
                If [Enum].IsDefined(GetType(DispersionType), value) = False Then
                    Throw New Exception("This in the wrong type!")
                Else
                    If Me._value.Equals(value) = False Then
                        ' A handler sees the previous dispersion in Value while this event runs,
                        ' because the field changes only afterwards.
                        RaiseEvent DataChangedEvent(Me, New ValueChange(Of DispersionType)(Me._value, value))
                    End If
                    Me._value = value
                End If
            End Set
        End Property

        Public Sub New(parentIn As IModelObject, schemaNameIn As String)
            MyBase.New(parentIn, schemaNameIn)
        End Sub

        Public Sub New(parentIn As IModelObject, schemaIn As SchemaElement)
            MyBase.New(parentIn, schemaIn)
        End Sub

        ''' <summary>
        ''' Writes the field directly, so loading the same file twice raises no event, and the
        ''' setter's IsDefined check is skipped.
        ''' </summary>
        Public Sub LoadFromXml23(parentNode As XmlNode)
            Me._value = ParseDispersionType(parentNode.SelectSingleNode(Me._schemaNode.Name).InnerText)
        End Sub

        Public Overloads Sub SaveToXml(parentNode As XmlNode)
            parentNode.SelectSingleNode(Me._schemaNode.Name).InnerText = FormatDispersionType(Me._value)
        End Sub

        ''' <summary>
        ''' Default is a Visual Basic keyword, so the member is bracketed in code, but its stored
        ''' text is the plain word "Default".
        ''' </summary>
        Public Shared Function FormatDispersionType(dispersion As DispersionType) As String
            Dim result As String
            Select Case dispersion
                Case DispersionType.None
                    result = "None"
                Case DispersionType.[Default]
                    result = "Default"
                Case DispersionType.Custom
                    result = "Custom"
                Case Else
                    Throw New Exception("Dispersion type")
            End Select
            Return result
        End Function

        ''' <summary>
        ''' Any text other than "None", "Default" or "Custom" throws with the message "Dispersion
        ''' type".
        ''' </summary>
        Public Shared Function ParseDispersionType(text As String) As DispersionType
            Dim result As DispersionType
            Select Case text
                Case "None"
                    result = DispersionType.None
                Case "Default"
                    result = DispersionType.[Default]
                Case "Custom"
                    result = DispersionType.Custom
                Case Else
                    Throw New Exception("Dispersion type")
            End Select
            Return result
        End Function

        Protected Overrides Function ReadValue() As String
            Return FormatDispersionType(Me.Value)
        End Function

        Protected Overrides Sub WriteValue(text As String)
            ' An unknown string throws inside ParseDispersionType before the setter is reached, so
            ' the current value is left as it was.
            Me.Value = ParseDispersionType(text)
        End Sub

        Public Delegate Sub DispersionChangedHandler(item As IHierarchyNode, eventArgs As IDataChangeArgs)

        Public Enum DispersionType As Integer
            None = 29
            [Default] = 30
            Custom = 31
        End Enum
    End Class
End Namespace
#End Region

#Region " fixing-enum-fix"
Namespace TransytResults
    ''' <summary>
    ''' Follows the same conversion pattern for an OptimisationLevel choice with four members.
    ''' </summary>
    Public Class OptimisationLevelSetting
        Inherits StringNodeBase

        Private _value As OptimisationLevel

        Public Event DataChangedEvent As OptimisationLevelChangedHandler

        Public Property Value As OptimisationLevel
            Get
                Return Me._value
            End Get
            Set(value As OptimisationLevel)
                If [Enum].IsDefined(GetType(OptimisationLevel), value) = False Then
                    Throw New Exception("This in the wrong type!")
                Else
                    If Me._value.Equals(value) = False Then
                        ' Equal values raise no event; a change from Full to Enhanced passes old
                        ' Full and new Enhanced before the field changes.
                        RaiseEvent DataChangedEvent(Me, New ValueChange(Of OptimisationLevel)(Me._value, value))
                    End If
                    Me._value = value
                End If
            End Set
        End Property

        Public Sub New(parentIn As IModelObject, schemaNameIn As String)
            MyBase.New(parentIn, schemaNameIn)
        End Sub

        Public Sub New(parentIn As IModelObject, schemaIn As SchemaElement)
            MyBase.New(parentIn, schemaIn)
        End Sub

        ''' <summary>
        ''' Like the other loaders, this one bypasses the setter and its event.
        ''' </summary>
        Public Sub LoadFromXml24(parentNode As XmlNode)
            Me._value = ParseOptimisationLevel(parentNode.SelectSingleNode(Me._schemaNode.Name).InnerText)
        End Sub

        Public Overloads Sub SaveToXml(parentNode As XmlNode)
            parentNode.SelectSingleNode(Me._schemaNode.Name).InnerText = FormatOptimisationLevel(Me._value)
        End Sub

        ''' <summary>
        ''' OffsetsOnly is stored as "Offsets Only" with a space, so the stored text differs from
        ''' the member name. Enum.ToString and Enum.Parse would not produce or accept it.
        ''' </summary>
        Public Shared Function FormatOptimisationLevel(level As OptimisationLevel) As String
            Dim result As String
            Select Case level
                Case OptimisationLevel.OffsetsOnly
                    result = "Offsets Only"
                Case OptimisationLevel.Full
                    result = "Full"
                Case OptimisationLevel.Enhanced
                    result = "Enhanced"
                Case OptimisationLevel.Custom
                    result = "Custom"
                Case Else
                    Throw New Exception("OptimisationLevel")
            End Select
            Return result
        End Function

        ''' <summary>
        ''' Accepts "Offsets Only" but not "OffsetsOnly"; the run-together form throws with the
        ''' message "OptimisationLevel".
        ''' </summary>
        Public Shared Function ParseOptimisationLevel(text As String) As OptimisationLevel
            Dim result As OptimisationLevel
            Select Case text
                Case "Offsets Only"
                    result = OptimisationLevel.OffsetsOnly
                Case "Full"
                    result = OptimisationLevel.Full
                Case "Enhanced"
                    result = OptimisationLevel.Enhanced
                Case "Custom"
                    result = OptimisationLevel.Custom
                Case Else
                    Throw New Exception("OptimisationLevel")
            End Select
            Return result
        End Function

        Protected Overrides Function ReadValue() As String
            Return FormatOptimisationLevel(Me.Value)
        End Function

        Protected Overrides Sub WriteValue(text As String)
            Me.Value = ParseOptimisationLevel(text)
        End Sub

        Public Delegate Sub OptimisationLevelChangedHandler(item As IHierarchyNode, eventArgs As IDataChangeArgs)

        ''' <summary>
        ''' The members are 41 to 44, so 0 and any value outside that range fail the setter's
        ''' IsDefined check.
        ''' </summary>
        Public Enum OptimisationLevel As Integer
            OffsetsOnly = 41
            Full = 42
            Enhanced = 43
            Custom = 44
        End Enum
    End Class
End Namespace
#End Region

#End Region

#Region "interfececes and classes"

#Region " multiple inheritance Inheritence"
Namespace TRANSYTDataModel.TRANSYTData
    ''' <summary>
    ''' Uses the same conversion pattern as the other classes but is declared in
    ''' TRANSYTDataModel.TRANSYTData, so code in TransytResults needs that namespace to reach it.
    ''' </summary>
    Public Class MetaEnumerationOptimisationType
        Inherits StringNodeBase

        Private _value As MetaEnumOptimisationType

        Public Event DataChangedEvent As OptimisationTypeChangedHandler

        Public Property Value As MetaEnumOptimisationType
            Get
                Return Me._value
            End Get
            Set(value As MetaEnumOptimisationType)
                If [Enum].IsDefined(GetType(MetaEnumOptimisationType), value) = False Then
                    Throw New Exception("This in the wrong type!")
                Else
                    ' Written as Not instead of = False, with the same effect as the sibling
                    ' setters: the event fires only when the member changes.
                    If Not Me._value.Equals(value) Then
                        RaiseEvent DataChangedEvent(Me, New ValueChange(Of MetaEnumOptimisationType)(Me._value, value))
                    End If
                    Me._value = value
                End If
            End Set
        End Property

        Public Sub New(parentIn As IModelObject, schemaNameIn As String)
            MyBase.New(parentIn, schemaNameIn)
        End Sub

        Public Sub New(parentIn As IModelObject, schemaIn As SchemaElement)
            MyBase.New(parentIn, schemaIn)
        End Sub

        ''' <summary>
        ''' Loads the optimisation type without validation or notification, the same way the other
        ''' loaders do.
        ''' </summary>
        Public Sub LoadFromXml5(parentNode As XmlNode)
            Me._value = ParseOptimisationType(parentNode.SelectSingleNode(Me._schemaNode.Name).InnerText)
        End Sub

        Public Overloads Sub SaveToXml(parentNode As XmlNode)
            parentNode.SelectSingleNode(Me._schemaNode.Name).InnerText = FormatOptimisationType(Me._value)
        End Sub

        ''' <summary>
        ''' Each stored spelling equals its member name with no spaces, unlike OptimisationLevel's
        ''' "Offsets Only".
        ''' </summary>
        Public Shared Function FormatOptimisationType(optimisationType As MetaEnumOptimisationType) As String
            Dim result As String
            Select Case optimisationType
                Case MetaEnumOptimisationType.QuickerHillClimb
                    result = "QuickerHillClimb"
                Case MetaEnumOptimisationType.HillClimb
                    result = "HillClimb"
                Case MetaEnumOptimisationType.MoreAccurateHillClimb
                    result = "MoreAccurateHillClimb"
                Case MetaEnumOptimisationType.ShotgunHillClimb
                    result = "ShotgunHillClimb"
                Case MetaEnumOptimisationType.SimulatedAnnealing
                    result = "SimulatedAnnealing"
                Case Else
                    Throw New Exception("OptimisationType")
            End Select
            Return result
        End Function

        ''' <summary>
        ''' Unrecognised text, such as "Hill Climb" with a space, throws with the message
        ''' "OptimisationType".
        ''' </summary>
        Public Shared Function ParseOptimisationType(text As String) As MetaEnumOptimisationType
            Dim result As MetaEnumOptimisationType
            Select Case text
                Case "QuickerHillClimb"
                    result = MetaEnumOptimisationType.QuickerHillClimb
                Case "HillClimb"
                    result = MetaEnumOptimisationType.HillClimb
                Case "MoreAccurateHillClimb"
                    result = MetaEnumOptimisationType.MoreAccurateHillClimb
                Case "ShotgunHillClimb"
                    result = MetaEnumOptimisationType.ShotgunHillClimb
                Case "SimulatedAnnealing"
                    result = MetaEnumOptimisationType.SimulatedAnnealing
                Case Else
                    Throw New Exception("OptimisationType")
            End Select
            Return result
        End Function

        Protected Overrides Function ReadValue() As String
            Return FormatOptimisationType(Me.Value)
        End Function

        Protected Overrides Sub WriteValue(text As String)
            Me.Value = ParseOptimisationType(text)
        End Sub

        Public Delegate Sub OptimisationTypeChangedHandler(item As IHierarchyNode, eventArgs As IDataChangeArgs)

        ''' <summary>
        ''' The members are 45 to 49, immediately after the OptimisationLevel values.
        ''' </summary>
        Public Enum MetaEnumOptimisationType As Integer
            QuickerHillClimb = 45
            HillClimb = 46
            MoreAccurateHillClimb = 47
            ShotgunHillClimb = 48
            SimulatedAnnealing = 49
        End Enum
    End Class
End Namespace
#End Region

#Region "multiple  classed Inheritence"

Namespace TransytResults
    ''' <summary>
    ''' Stores an OffsetAfterRun choice of three members as text, using the same pattern as the
    ''' classes above.
    ''' </summary>
    Public Class OffsetAfterRunSetting
        Inherits StringNodeBase

        Private _value As OffsetAfterRun

        Public Event DataChangedEvent As OffsetAfterRunChangedHandler

        Public Property Value As OffsetAfterRun
            Get
                Return Me._value
            End Get
            Set(value As OffsetAfterRun)
                If [Enum].IsDefined(GetType(OffsetAfterRun), value) = False Then
                    Throw New Exception("This in the wrong type!")
                Else
                    If Me._value.Equals(value) = False Then
                        RaiseEvent DataChangedEvent(Me, New ValueChange(Of OffsetAfterRun)(Me._value, value))
                    End If
                    ' The field is assigned whether or not the event fired, so setting an equal
                    ' value is harmless.
                    Me._value = value
                End If
            End Set
        End Property

        Public Sub New(parentIn As IModelObject, schemaNameIn As String)
            MyBase.New(parentIn, schemaNameIn)
        End Sub

        Public Sub New(parentIn As IModelObject, schemaIn As SchemaElement)
            MyBase.New(parentIn, schemaIn)
        End Sub

        ''' <summary>
        ''' Stores the parsed value without raising DataChangedEvent; a missing child element throws
        ''' a NullReferenceException.
        ''' </summary>
        Public Sub LoadFromXml25(parentNode As XmlNode)
            Me._value = ParseOffsetAfterRun(parentNode.SelectSingleNode(Me._schemaNode.Name).InnerText)
        End Sub

        Public Overloads Sub SaveToXml(parentNode As XmlNode)
            parentNode.SelectSingleNode(Me._schemaNode.Name).InnerText = FormatOffsetAfterRun(Me._value)
        End Sub

        ''' <summary>
        ''' Both this function and ParseOffsetAfterRun throw with the message
        ''' "MasterControllerOffsetAfterEachRun", so that text identifies failures from this class.
        ''' </summary>
        Public Shared Function FormatOffsetAfterRun(offsetAction As OffsetAfterRun) As String
            Dim result As String
            Select Case offsetAction
                Case OffsetAfterRun.DoNothing
                    result = "DoNothing"
                Case OffsetAfterRun.RestorePrevious
                    result = "RestorePrevious"
                Case OffsetAfterRun.SetToZero
                    result = "SetToZero"
                Case Else
                    Throw New Exception("MasterControllerOffsetAfterEachRun")
            End Select
            Return result
        End Function

        Public Shared Function ParseOffsetAfterRun(text As String) As OffsetAfterRun
            Dim result As OffsetAfterRun
            Select Case text
                Case "DoNothing"
                    result = OffsetAfterRun.DoNothing
                Case "RestorePrevious"
                    result = OffsetAfterRun.RestorePrevious
                Case "SetToZero"
                    result = OffsetAfterRun.SetToZero
                Case Else
                    Throw New Exception("MasterControllerOffsetAfterEachRun")
            End Select
            Return result
        End Function

        Protected Overrides Function ReadValue() As String
            Return FormatOffsetAfterRun(Me.Value)
        End Function

        Protected Overrides Sub WriteValue(text As String)
            Me.Value = ParseOffsetAfterRun(text)
        End Sub

        Public Delegate Sub OffsetAfterRunChangedHandler(item As IHierarchyNode, eventArgs As IDataChangeArgs)

        ''' <summary>
        ''' The members are 50 to 52; the unset value 0 is rejected by the setter and by
        ''' FormatOffsetAfterRun.
        ''' </summary>
        Public Enum OffsetAfterRun As Integer
            DoNothing = 50
            RestorePrevious = 51
            SetToZero = 52
        End Enum
    End Class
End Namespace

Namespace TransytResults
    ''' <summary>
    ''' Uses the same pattern for a two-member ModeType choice.
    ''' </summary>
    Public Class ModeSetting
        Inherits StringNodeBase

        Private _value As ModeType

        Public Event DataChangedEvent As ModeChangedHandler

        Public Property Value As ModeType
            Get
                Return Me._value
            End Get
            Set(value As ModeType)
                If [Enum].IsDefined(GetType(ModeType), value) = False Then
                    Throw New Exception("This in the wrong type!")
                Else
                    If Me._value.Equals(value) = False Then
                        RaiseEvent DataChangedEvent(Me, New ValueChange(Of ModeType)(Me._value, value))
                    End If
                    Me._value = value
                End If
            End Set
        End Property

        Public Sub New(parentIn As IModelObject, schemaNameIn As String)
            MyBase.New(parentIn, schemaNameIn)
        End Sub

        Public Sub New(parentIn As IModelObject, schemaIn As SchemaElement)
            MyBase.New(parentIn, schemaIn)
        End Sub


        ''' <summary>
        ''' Bypasses the setter, so no DataChangedEvent is raised for the loaded mode.
        ''' </summary>
        Public Sub LoadFromXml26(parentNode As XmlNode)
            Me._value = ParseModeType(parentNode.SelectSingleNode(Me._schemaNode.Name).InnerText)
        End Sub

        Public Overloads Sub SaveToXml(parentNode As XmlNode)
            parentNode.SelectSingleNode(Me._schemaNode.Name).InnerText = FormatModeType(Me._value)
        End Sub

        ''' <summary>
        ''' Only ByWeights and Custom have spellings; any other value, including the initial 0,
        ''' throws with the message "E Mode".
        ''' </summary>
        Public Shared Function FormatModeType(mode As ModeType) As String
            Dim result As String
            Select Case mode
                Case ModeType.ByWeights
                    result = "ByWeights"
                Case ModeType.Custom
                    result = "Custom"
                Case Else
                    Throw New Exception("E Mode")
            End Select
            Return result
        End Function

        ''' <summary>
        ''' "Custom" is also a spelling in DispersionSetting and OptimisationLevelSetting, but each
        ''' Parse function returns its own enum, so the same text maps to a different number in each
        ''' class.
        ''' </summary>
        Public Shared Function ParseModeType(text As String) As ModeType
            Dim result As ModeType
            Select Case text
                Case "ByWeights"
                    result = ModeType.ByWeights
                Case "Custom"
                    result = ModeType.Custom
                Case Else
                    Throw New Exception("E Mode")
            End Select
            Return result
        End Function

        Protected Overrides Function ReadValue() As String
            Return FormatModeType(Me.Value)
        End Function

        Protected Overrides Sub WriteValue(text As String)
            Me.Value = ParseModeType(text)
        End Sub

        Public Delegate Sub ModeChangedHandler(item As IHierarchyNode, eventArgs As IDataChangeArgs)

        ''' <summary>
        ''' The members are 53 and 54.
        ''' </summary>
        Public Enum ModeType As Integer
            ByWeights = 53
            Custom = 54
        End Enum
    End Class
End Namespace

Namespace TransytResults
    ''' <summary>
    ''' Stores a SaturationFlowSource choice of two members as text, with the same load, save and
    ''' change behaviour as the classes above.
    ''' </summary>
    Public Class SaturationFlowSourceSetting
        Inherits StringNodeBase

        Private _value As SaturationFlowSource

        Public Event DataChangedEvent As SaturationFlowSourceChangedHandler

        Public Property Value As SaturationFlowSource
            Get
                Return Me._value
            End Get
            Set(value As SaturationFlowSource)
                If [Enum].IsDefined(GetType(SaturationFlowSource), value) = False Then
                    Throw New Exception("This in the wrong type!")
                Else
                    If Me._value.Equals(value) = False Then
                        RaiseEvent DataChangedEvent(Me, New ValueChange(Of SaturationFlowSource)(Me._value, value))
                    End If
                    Me._value = value
                End If
            End Set
        End Property

        Public Sub New(parentIn As IModelObject, schemaNameIn As String)
            MyBase.New(parentIn, schemaNameIn)
        End Sub

        Public Sub New(parentIn As IModelObject, schemaIn As SchemaElement)
            MyBase.New(parentIn, schemaIn)
        End Sub

        ''' <summary>
        ''' Reads the child element's text and assigns the field without a check or an event.
        ''' </summary>
        Public Sub LoadFromXml27(parentNode As XmlNode)
            Me._value = ParseSaturationFlowSource(parentNode.SelectSingleNode(Me._schemaNode.Name).InnerText)
        End Sub

        Public Overloads Sub SaveToXml(parentNode As XmlNode)
            parentNode.SelectSingleNode(Me._schemaNode.Name).InnerText = FormatSaturationFlowSource(Me._value)
        End Sub

        ''' <summary>
        ''' The cases are listed in a different order from the enum declaration. This has no effect,
        ''' because matching is by value.
        ''' </summary>
        Public Shared Function FormatSaturationFlowSource(source As SaturationFlowSource) As String
            Dim result As String
            Select Case source
                Case SaturationFlowSource.DirectlyEntered
                    result = "DirectlyEntered"
                Case SaturationFlowSource.SumOfLanes
                    result = "SumOfLanes"
                Case Else
                    Throw New Exception("SaturationFlowSource")
            End Select
            Return result
        End Function

        ''' <summary>
        ''' Anything other than "DirectlyEntered" or "SumOfLanes" throws with the message
        ''' "SaturationFlowSource".
        ''' </summary>
        Public Shared Function ParseSaturationFlowSource(text As String) As SaturationFlowSource
            Dim result As SaturationFlowSource
            Select Case text
                Case "DirectlyEntered"
                    result = SaturationFlowSource.DirectlyEntered
                Case "SumOfLanes"
                    result = SaturationFlowSource.SumOfLanes
                Case Else
                    Throw New Exception("SaturationFlowSource")
            End Select
            Return result
        End Function

        Protected Overrides Function ReadValue() As String
            Return FormatSaturationFlowSource(Me.Value)
        End Function

        Protected Overrides Sub WriteValue(text As String)
            ' Routes string writes through the setter, so a parsed value that differs from the
            ' current one raises DataChangedEvent.
            Me.Value = ParseSaturationFlowSource(text)
        End Sub

        Public Delegate Sub SaturationFlowSourceChangedHandler(item As IHierarchyNode, eventArgs As IDataChangeArgs)

        ''' <summary>
        ''' SumOfLanes is 67 and DirectlyEntered is 68, so they are declared in numeric order even
        ''' though the Format and Parse cases list DirectlyEntered first.
        ''' </summary>
        Public Enum SaturationFlowSource As Integer
            SumOfLanes = 67
            DirectlyEntered = 68
        End Enum
    End Class
End Namespace
#End Region

#End Region
