' Defines six string-backed enumeration nodes. Each node holds one enum value, checks it against
' its enum when it is assigned, and converts it to and from a fixed text spelling. Every class
' pairs a shared Format function with a shared Parse function, so the XML text and the string
' exposed through ReadValue and WriteValue use the same spellings. WriteValue goes through the
' Value setter, which rejects undefined numbers and raises DataChangedEvent before it stores a
' differing value. The numbered LoadFromXml methods write the private field directly, so they
' neither validate nor notify. Across the six enums the member numbers run from 25 to 50 and never
' overlap.
Imports Core
Imports DataTypes
Imports SchemaModel

Namespace Framework.FrameworkData

    ''' <summary>
    ''' Holds one phase type and is the only class in Framework.FrameworkData; the classes in
    ''' BendContracts below repeat its shape with other enums.
    ''' </summary>
    Public Class MetaEnumerationPhaseTypes
        Inherits StringNodeBase
        ''' <summary>
        ''' Raised only from the Value setter, and only when the incoming value differs; the XML
        ''' load path never raises it.
        ''' </summary>
        Public Event DataChangedEvent As PhaseTypeChangedHandler

        Public Delegate Sub PhaseTypeChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

        ''' <summary>
        ''' Members are numbered 30 to 40 rather than from zero, so the field's default of 0 matches
        ''' no member.
        ''' </summary>
        Public Enum MetaEnumPhaseTypes
            NotSpecified = 30
            Traffic = 31
            Pedestrian = 32
            Indicativearrow = 33
            Filter = 34
            Bus = 35
            Cycle = 36
            LRT = 37
            Tram = 38
            Dummy = 39
            Wigwag = 40


        End Enum
        ''' <summary>
        ''' Starts as 0, which is outside 30 to 40. Until Value is set or LoadFromXml3 runs,
        ''' FormatPhaseType falls through to Case Else and throws, so ReadValue fails on a fresh
        ''' node.
        ''' </summary>
        Private iValue As MetaEnumPhaseTypes
        Public Property Value() As MetaEnumPhaseTypes
            Get
                Return iValue
            End Get
            Set(ByVal value As MetaEnumPhaseTypes)
                ' IsDefined accepts only named members of this enum. For example, CType(41,
                ' MetaEnumPhaseTypes) is rejected even though 41 is LaneGainLossValue.Losing,
                ' because each enum is checked only against its own numbers.
                If Not [Enum].IsDefined(GetType(MetaEnumPhaseTypes), value) Then

                    Throw New Exception("This in the wrong type!")

                End If

                ' The event fires before the assignment on the next step, so a handler that reads
                ' Value still sees the old value. Assigning the same value a second time raises
                ' nothing.
                If Not iValue.Equals(value) Then

                    ' ValueChange receives the stored value first and the incoming value second.
                    RaiseEvent DataChangedEvent(Me, New ValueChange(Of MetaEnumPhaseTypes)(iValue, value))

                End If

                iValue = value

            End Set
        End Property

        Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
            MyBase.New(parentIn, schemaNameIn)
        End Sub

        Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
            MyBase.New(parentIn, schemaIn)
        End Sub

        ''' <summary>
        ''' Finds the child element named by the schema node and parses its text. If that child is
        ''' absent, SelectSingleNode returns Nothing and reading InnerText throws; unknown text
        ''' throws from ParsePhaseType. The field is assigned directly, so the setter's check and
        ''' DataChangedEvent are both skipped.
        ''' </summary>
        Sub LoadFromXml3(ByVal xmlNode As System.Xml.XmlNode)

            Me.iValue = ParsePhaseType(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)

        End Sub

        ''' <summary>
        ''' Overwrites the text of a child element that must already exist; SelectSingleNode does
        ''' not create it.
        ''' </summary>
        Overloads Sub SaveToXml(ByVal xmlNode As System.Xml.XmlNode)

            xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = MetaEnumerationPhaseTypes.FormatPhaseType(iValue)

        End Sub

        ''' <summary>
        ''' Maps each member to the exact text ParsePhaseType accepts. Every spelling equals the
        ''' member name except Wigwag, which is written as "Wig-wag".
        ''' </summary>
        Public Shared Function FormatPhaseType(ByVal enumValue As MetaEnumPhaseTypes) As String

            Select Case enumValue

                Case MetaEnumPhaseTypes.NotSpecified
                    Return "NotSpecified"
                Case MetaEnumPhaseTypes.Traffic
                    Return "Traffic"
                Case MetaEnumPhaseTypes.Pedestrian
                    Return "Pedestrian"
                Case MetaEnumPhaseTypes.Indicativearrow
                    Return "Indicativearrow"
                Case MetaEnumPhaseTypes.Filter
                    Return "Filter"
                Case MetaEnumPhaseTypes.Bus
                    Return "Bus"
                Case MetaEnumPhaseTypes.Cycle
                    Return "Cycle"
                Case MetaEnumPhaseTypes.LRT
                    Return "LRT"
                Case MetaEnumPhaseTypes.Tram
                    Return "Tram"
                Case MetaEnumPhaseTypes.Dummy
                    Return "Dummy"
                Case MetaEnumPhaseTypes.Wigwag
                    Return "Wig-wag"
                Case Else

                    ' Reached only for numbers outside 30 to 40, such as the untouched default 0.
                    Throw New Exception("Type")
            End Select

        End Function

        ''' <summary>
        ''' Exact-match inverse of FormatPhaseType. "Wigwag" without the hyphen, or "Bus" with a
        ''' leading space, falls through to Case Else and throws.
        ''' </summary>
        Public Shared Function ParsePhaseType(ByVal stringIn As String) As MetaEnumPhaseTypes

            Select Case stringIn

                ' The cases appear in a different order from FormatPhaseType; the order has no
                ' effect because every text is distinct.
                Case "NotSpecified"
                    Return MetaEnumPhaseTypes.NotSpecified
                Case "Pedestrian"
                    Return MetaEnumPhaseTypes.Pedestrian
                Case "Traffic"
                    Return MetaEnumPhaseTypes.Traffic
                Case "Indicativearrow"
                    Return MetaEnumPhaseTypes.Indicativearrow
                Case "Filter"
                    Return MetaEnumPhaseTypes.Filter
                Case "Bus"
                    Return MetaEnumPhaseTypes.Bus
                Case "Cycle"
                    Return MetaEnumPhaseTypes.Cycle
                Case "LRT"
                    Return MetaEnumPhaseTypes.LRT
                Case "Tram"
                    Return MetaEnumPhaseTypes.Tram
                Case "Dummy"
                    Return MetaEnumPhaseTypes.Dummy
                Case "Wig-wag"
                    Return MetaEnumPhaseTypes.Wigwag
                Case Else

                    Throw New Exception("Type")

            End Select

        End Function

        ''' <summary>
        ''' Gives the base class the same spelling that SaveToXml writes.
        ''' </summary>
        Protected Overrides Function ReadValue() As String
            Return FormatPhaseType(Value)
        End Function

        ''' <summary>
        ''' Parses first and then assigns through Value, so unknown text throws before anything
        ''' changes. A recognised, different value raises DataChangedEvent, which LoadFromXml3 never
        ''' does.
        ''' </summary>
        Protected Overrides Sub WriteValue(ByVal stringIn As String)
            Value = ParsePhaseType(stringIn)
        End Sub

    End Class
End Namespace
Namespace BendContracts

    ''' <summary>
    ''' Holds StartTime, EndTime or StartAndEndTime, numbered 25 to 27, and follows the same
    ''' validate, notify, then store order as the phase type node.
    ''' </summary>
    Public Class LockType
        Inherits StringNodeBase
        Public Event DataChangedEvent As LockTypeChangedHandler

        Public Delegate Sub LockTypeChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

        Public Enum LockTypeValue
            StartTime = 25
            EndTime = 26
            StartAndEndTime = 27
        End Enum

        ''' <summary>
        ''' The default 0 lies outside 25 to 27, so FormatLockType throws until a value is set or
        ''' LoadFromXml12 runs.
        ''' </summary>
        Private iValue As LockTypeValue
        Public Property Value() As LockTypeValue
            Get
                Return iValue
            End Get
            Set(ByVal value As LockTypeValue)
                ' Example: CType(28, LockTypeValue) fails here because 28 belongs to
                ' ManipulationModeValue.
                If Not [Enum].IsDefined(GetType(LockTypeValue), value) Then

                    Throw New Exception("This in the wrong type!")

                End If

                ' Comparing first means WriteValue("EndTime") on a node already holding EndTime
                ' notifies no one.
                If Not iValue.Equals(value) Then

                    RaiseEvent DataChangedEvent(Me, New ValueChange(Of LockTypeValue)(iValue, value))

                End If

                iValue = value

            End Set
        End Property

        Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
            MyBase.New(parentIn, schemaNameIn)
        End Sub

        Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
            MyBase.New(parentIn, schemaIn)
        End Sub

        ''' <summary>
        ''' Like LoadFromXml3, fills the field without going through the setter, so listeners hear
        ''' nothing about the loaded value.
        ''' </summary>
        Sub LoadFromXml12(ByVal xmlNode As System.Xml.XmlNode)

            Me.iValue = ParseLockType(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)

        End Sub

        ''' <summary>
        ''' Writes "StartTime", "EndTime" or "StartAndEndTime" into the existing child element named
        ''' by the schema node.
        ''' </summary>
        Overloads Sub SaveToXml(ByVal xmlNode As System.Xml.XmlNode)

            xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = LockType.FormatLockType(iValue)

        End Sub

        ''' <summary>
        ''' Each spelling is the member name itself, so all three members survive a Format then
        ''' Parse round trip.
        ''' </summary>
        Public Shared Function FormatLockType(ByVal enumValue As LockTypeValue) As String

            Select Case enumValue

                Case LockTypeValue.StartTime
                    Return "StartTime"
                Case LockTypeValue.EndTime
                    Return "EndTime"
                Case LockTypeValue.StartAndEndTime
                    Return "StartAndEndTime"

                Case Else

                    Throw New Exception("LockType")
            End Select

        End Function

        ''' <summary>
        ''' Accepts only the three texts FormatLockType produces; anything else throws with the
        ''' message "LockType".
        ''' </summary>
        Public Shared Function ParseLockType(ByVal stringIn As String) As LockTypeValue

            Select Case stringIn

                Case "StartTime"
                    Return LockTypeValue.StartTime
                Case "EndTime"
                    Return LockTypeValue.EndTime
                Case "StartAndEndTime"
                    Return LockTypeValue.StartAndEndTime


                Case Else

                    Throw New Exception("LockType")

            End Select

        End Function

        Protected Overrides Function ReadValue() As String
            Return FormatLockType(Value)
        End Function

        ''' <summary>
        ''' Routes through Value, so a parsed change is validated and reported.
        ''' </summary>
        Protected Overrides Sub WriteValue(ByVal stringIn As String)
            Value = ParseLockType(stringIn)
        End Sub

    End Class

    ''' <summary>
    ''' Holds StageBased (28) or PhaseBased (29). Both error paths use the message
    ''' "SignalsManipulationMode" rather than the class name.
    ''' </summary>
    Public Class ManipulationMode
        Inherits StringNodeBase
        Public Event DataChangedEvent As ManipulationModeChangedHandler

        Public Delegate Sub ManipulationModeChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

        Public Enum ManipulationModeValue
            StageBased = 28
            PhaseBased = 29
        End Enum

        ''' <summary>
        ''' The zero default is neither 28 nor 29, so reading before any assignment throws from
        ''' FormatManipulationMode.
        ''' </summary>
        Private iValue As ManipulationModeValue
        Public Property Value() As ManipulationModeValue
            Get
                Return iValue
            End Get
            Set(ByVal value As ManipulationModeValue)
                If Not [Enum].IsDefined(GetType(ManipulationModeValue), value) Then

                    Throw New Exception("This in the wrong type!")

                End If

                ' Only a real change from StageBased to PhaseBased, or back, reaches listeners.
                If Not iValue.Equals(value) Then

                    RaiseEvent DataChangedEvent(Me, New ValueChange(Of ManipulationModeValue)(iValue, value))

                End If

                iValue = value

            End Set
        End Property

        Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
            MyBase.New(parentIn, schemaNameIn)
        End Sub

        Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
            MyBase.New(parentIn, schemaIn)
        End Sub

        ''' <summary>
        ''' Loads the field directly, as the other LoadFromXml methods do; text other than the two
        ''' spellings throws.
        ''' </summary>
        Sub LoadFromXml13(ByVal xmlNode As System.Xml.XmlNode)

            Me.iValue = ParseManipulationMode(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)

        End Sub

        Overloads Sub SaveToXml(ByVal xmlNode As System.Xml.XmlNode)

            xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = ManipulationMode.FormatManipulationMode(iValue)

        End Sub

        ''' <summary>
        ''' Example: PhaseBased (29) gives "PhaseBased", and ParseManipulationMode("PhaseBased")
        ''' returns 29.
        ''' </summary>
        Public Shared Function FormatManipulationMode(ByVal enumValue As ManipulationModeValue) As String

            Select Case enumValue

                Case ManipulationModeValue.StageBased
                    Return "StageBased"
                Case ManipulationModeValue.PhaseBased
                    Return "PhaseBased"

                Case Else

                    Throw New Exception("SignalsManipulationMode")
            End Select

        End Function

        ''' <summary>
        ''' Exact text match only; a value that reached SaveToXml parses back to the same member.
        ''' </summary>
        Public Shared Function ParseManipulationMode(ByVal stringIn As String) As ManipulationModeValue

            Select Case stringIn

                Case "StageBased"
                    Return ManipulationModeValue.StageBased
                Case "PhaseBased"
                    Return ManipulationModeValue.PhaseBased


                Case Else

                    Throw New Exception("SignalsManipulationMode")

            End Select

        End Function

        Protected Overrides Function ReadValue() As String
            Return FormatManipulationMode(Value)
        End Function

        ''' <summary>
        ''' Assigning through Value rather than the field keeps WriteValue observable through
        ''' DataChangedEvent.
        ''' </summary>
        Protected Overrides Sub WriteValue(ByVal stringIn As String)
            Value = ParseManipulationMode(stringIn)
        End Sub

    End Class

    ''' <summary>
    ''' Holds Losing (41) or Gaining (42), numbers that follow directly after Wigwag (40).
    ''' </summary>
    Public Class LaneGainLoss
        Inherits StringNodeBase
        Public Event DataChangedEvent As LaneGainLossChangedHandler

        Public Delegate Sub LaneGainLossChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

        Public Enum LaneGainLossValue
            Losing = 41
            Gaining = 42
        End Enum

        ''' <summary>
        ''' Defaults to 0, which neither member uses.
        ''' </summary>
        Private iValue As LaneGainLossValue
        Public Property Value() As LaneGainLossValue
            Get
                Return iValue
            End Get
            Set(ByVal value As LaneGainLossValue)
                ' Rejects numbers other than 41 and 42; for instance 43, which is
                ' CyclingMultiplicityValue.Single, fails here.
                If Not [Enum].IsDefined(GetType(LaneGainLossValue), value) Then

                    Throw New Exception("This in the wrong type!")

                End If

                If Not iValue.Equals(value) Then

                    RaiseEvent DataChangedEvent(Me, New ValueChange(Of LaneGainLossValue)(iValue, value))

                End If

                iValue = value

            End Set
        End Property

        Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
            MyBase.New(parentIn, schemaNameIn)
        End Sub

        Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
            MyBase.New(parentIn, schemaIn)
        End Sub

        ''' <summary>
        ''' Stores the parsed value without notifying. Callers that need DataChangedEvent must
        ''' assign Value instead.
        ''' </summary>
        Sub LoadFromXml14(ByVal xmlNode As System.Xml.XmlNode)

            Me.iValue = ParseLaneGainLoss(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)

        End Sub

        Overloads Sub SaveToXml(ByVal xmlNode As System.Xml.XmlNode)

            xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = LaneGainLoss.FormatLaneGainLoss(iValue)

        End Sub

        ''' <summary>
        ''' Both spellings match the member names; the shared message "Type" is also used by the
        ''' phase type converters.
        ''' </summary>
        Public Shared Function FormatLaneGainLoss(ByVal enumValue As LaneGainLossValue) As String

            Select Case enumValue

                Case LaneGainLossValue.Losing
                    Return "Losing"
                Case LaneGainLossValue.Gaining
                    Return "Gaining"

                Case Else

                    Throw New Exception("Type")
            End Select

        End Function

        ''' <summary>
        ''' Texts other than "Losing" and "Gaining" throw before any state is touched.
        ''' </summary>
        Public Shared Function ParseLaneGainLoss(ByVal stringIn As String) As LaneGainLossValue

            Select Case stringIn

                Case "Losing"
                    Return LaneGainLossValue.Losing
                Case "Gaining"
                    Return LaneGainLossValue.Gaining

                Case Else

                    Throw New Exception("Type")

            End Select

        End Function

        Protected Overrides Function ReadValue() As String
            Return FormatLaneGainLoss(Value)
        End Function

        ''' <summary>
        ''' Parse, then assign through the setter, in that order.
        ''' </summary>
        Protected Overrides Sub WriteValue(ByVal stringIn As String)
            Value = ParseLaneGainLoss(stringIn)
        End Sub

    End Class

    ''' <summary>
    ''' Single and Double are bracketed because they are Visual Basic type keywords; their stored
    ''' text is the plain words "Single" and "Double".
    ''' </summary>
    Public Class CyclingMultiplicity
        Inherits StringNodeBase
        Public Event DataChangedEvent As CyclingMultiplicityChangedHandler

        Public Delegate Sub CyclingMultiplicityChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

        Public Enum CyclingMultiplicityValue
            [Single] = 43
            [Double] = 44
            Triple = 45
            Quadruple = 46
        End Enum

        ''' <summary>
        ''' Default 0 is outside 43 to 46, so ReadValue throws until a value is set or loaded.
        ''' </summary>
        Private iValue As CyclingMultiplicityValue
        Public Property Value() As CyclingMultiplicityValue
            Get
                Return iValue
            End Get
            Set(ByVal value As CyclingMultiplicityValue)
                ' Example: 47 is refused here even though it is BackgroundStyleValue.All.
                If Not [Enum].IsDefined(GetType(CyclingMultiplicityValue), value) Then

                    Throw New Exception("This in the wrong type!")

                End If

                ' Equal values skip the event, so repeated loads through WriteValue do not produce
                ' duplicate notifications.
                If Not iValue.Equals(value) Then

                    RaiseEvent DataChangedEvent(Me, New ValueChange(Of CyclingMultiplicityValue)(iValue, value))

                End If

                iValue = value

            End Set
        End Property

        Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
            MyBase.New(parentIn, schemaNameIn)
        End Sub

        Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
            MyBase.New(parentIn, schemaIn)
        End Sub

        ''' <summary>
        ''' Direct field write with no event, like the other numbered load methods.
        ''' </summary>
        Sub LoadFromXml15(ByVal xmlNode As System.Xml.XmlNode)

            Me.iValue = ParseCyclingMultiplicity(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)

        End Sub

        Overloads Sub SaveToXml(ByVal xmlNode As System.Xml.XmlNode)

            xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = CyclingMultiplicity.FormatCyclingMultiplicity(iValue)

        End Sub

        ''' <summary>
        ''' Example: Triple (45) is written as "Triple", and ParseCyclingMultiplicity turns "Triple"
        ''' back into 45.
        ''' </summary>
        Public Shared Function FormatCyclingMultiplicity(ByVal enumValue As CyclingMultiplicityValue) As String

            Select Case enumValue

                Case CyclingMultiplicityValue.[Single]
                    Return "Single"
                Case CyclingMultiplicityValue.[Double]
                    Return "Double"
                Case CyclingMultiplicityValue.Triple
                    Return "Triple"
                Case CyclingMultiplicityValue.Quadruple
                    Return "Quadruple"

                Case Else

                    Throw New Exception("MultipleCycling")
            End Select

        End Function

        ''' <summary>
        ''' Any text outside the four names throws with the message "MultipleCycling".
        ''' </summary>
        Public Shared Function ParseCyclingMultiplicity(ByVal stringIn As String) As CyclingMultiplicityValue

            Select Case stringIn

                Case "Single"
                    Return CyclingMultiplicityValue.[Single]
                Case "Double"
                    Return CyclingMultiplicityValue.[Double]
                Case "Triple"
                    Return CyclingMultiplicityValue.Triple
                Case "Quadruple"
                    Return CyclingMultiplicityValue.Quadruple

                Case Else

                    Throw New Exception("MultipleCycling")

            End Select

        End Function

        Protected Overrides Function ReadValue() As String
            Return FormatCyclingMultiplicity(Value)
        End Function

        ''' <summary>
        ''' Validation and notification come from the Value setter, not from this method.
        ''' </summary>
        Protected Overrides Sub WriteValue(ByVal stringIn As String)
            Value = ParseCyclingMultiplicity(stringIn)
        End Sub

    End Class

    ''' <summary>
    ''' Holds one of four styles numbered 47 to 50, the highest numbers used in these enums.
    ''' </summary>
    Public Class BackgroundStyle
        Inherits StringNodeBase
        Public Event DataChangedEvent As BackgroundStyleChangedHandler

        Public Delegate Sub BackgroundStyleChangedHandler(ByVal item As IHierarchyNode, ByVal eventArgs As IDataChangeArgs)

        Public Enum BackgroundStyleValue
            All = 47
            BackgroundOnly = 48
            BackgroundAndNumbersOnly = 49
            DiagramOnly = 50
        End Enum

        ''' <summary>
        ''' Until it is assigned, the field holds 0, and FormatBackgroundStyle throws for it.
        ''' </summary>
        Private iValue As BackgroundStyleValue
        Public Property Value() As BackgroundStyleValue
            Get
                Return iValue
            End Get
            Set(ByVal value As BackgroundStyleValue)
                ' Only 47, 48, 49 and 50 pass this check.
                If Not [Enum].IsDefined(GetType(BackgroundStyleValue), value) Then

                    Throw New Exception("This in the wrong type!")

                End If

                If Not iValue.Equals(value) Then

                    RaiseEvent DataChangedEvent(Me, New ValueChange(Of BackgroundStyleValue)(iValue, value))

                End If

                iValue = value

            End Set
        End Property

        Sub New(ByVal parentIn As IModelObject, ByVal schemaNameIn As String)
            MyBase.New(parentIn, schemaNameIn)
        End Sub

        Sub New(ByVal parentIn As IModelObject, ByVal schemaIn As SchemaElement)
            MyBase.New(parentIn, schemaIn)
        End Sub

        ''' <summary>
        ''' Sets the field straight from the XML text without raising DataChangedEvent; a missing
        ''' child element or unknown text throws.
        ''' </summary>
        Sub LoadFromXml16(ByVal xmlNode As System.Xml.XmlNode)

            Me.iValue = ParseBackgroundStyle(xmlNode.SelectSingleNode(_schemaNode.Name).InnerText)

        End Sub

        Overloads Sub SaveToXml(ByVal xmlNode As System.Xml.XmlNode)

            xmlNode.SelectSingleNode(_schemaNode.Name).InnerText = BackgroundStyle.FormatBackgroundStyle(iValue)

        End Sub

        ''' <summary>
        ''' Example: BackgroundAndNumbersOnly (49) is written as "BackgroundAndNumbersOnly", the
        ''' member name unchanged.
        ''' </summary>
        Public Shared Function FormatBackgroundStyle(ByVal enumValue As BackgroundStyleValue) As String

            Select Case enumValue

                Case BackgroundStyleValue.All
                    Return "All"
                Case BackgroundStyleValue.BackgroundOnly
                    Return "BackgroundOnly"
                Case BackgroundStyleValue.BackgroundAndNumbersOnly
                    Return "BackgroundAndNumbersOnly"
                Case BackgroundStyleValue.DiagramOnly
                    Return "DiagramOnly"

                Case Else

                    Throw New Exception("BackgroundStyle")
            End Select

        End Function

        ''' <summary>
        ''' Exact inverse of FormatBackgroundStyle; text such as "Diagram" that matches no case
        ''' throws with the message "BackgroundStyle".
        ''' </summary>
        Public Shared Function ParseBackgroundStyle(ByVal stringIn As String) As BackgroundStyleValue

            Select Case stringIn

                Case "All"
                    Return BackgroundStyleValue.All
                Case "BackgroundOnly"
                    Return BackgroundStyleValue.BackgroundOnly
                Case "BackgroundAndNumbersOnly"
                    Return BackgroundStyleValue.BackgroundAndNumbersOnly
                Case "DiagramOnly"
                    Return BackgroundStyleValue.DiagramOnly

                Case Else

                    Throw New Exception("BackgroundStyle")

            End Select

        End Function

        ''' <summary>
        ''' Returns the same spelling that SaveToXml stores, so the two text paths agree.
        ''' </summary>
        Protected Overrides Function ReadValue() As String
            Return FormatBackgroundStyle(Value)
        End Function

        ''' <summary>
        ''' Unknown text throws in ParseBackgroundStyle before the setter runs, so the setter's
        ''' IsDefined check matters only for values cast from integers.
        ''' </summary>
        Protected Overrides Sub WriteValue(ByVal stringIn As String)
            Value = ParseBackgroundStyle(stringIn)
        End Sub

    End Class

End Namespace
