' Turns a list of string dictionaries into objects of a type generated at run time, so each key
' becomes a String property. CreateRecords gathers every distinct key, and BuildType emits a class
' with one field-backed property per key. Each record is then filled in by reflection. Property
' identifiers come from a counter, and the original key is kept only in the property's
' DisplayNameAttribute.
Imports System.Reflection
Imports System.Reflection.Emit

Namespace App.Base
Friend Class DynamicRecordFactory
    Private Shared m_intNextTempPropertyNum As Integer = 1

    ''' <summary>
    ''' Describes one generated property: its identifier, its CLR type and the text stored in its
    ''' DisplayNameAttribute.
    ''' </summary>
    Private Class DynamicPropertyInfo
        Public ReadOnly UniqueId As String
        Public ReadOnly DataType As Type
        Public ReadOnly DisplayName As String
        Public Sub New(ByVal uniqueIDin As String, ByVal dataTypeIn As Type, ByVal displayNameIn As String)
            MyBase.New()
            Me.UniqueId = uniqueIDin
            Me.DataType = dataTypeIn
            Me.DisplayName = displayNameIn
        End Sub
    End Class

    ''' <summary>
    ''' Emits a new collectible dynamic assembly on each call, holding one public class named
    ''' TempClass with a default constructor. Types from separate calls are distinct even though
    ''' they share that name.
    ''' </summary>
    Private Shared Function BuildType(ByVal members As ICollection(Of DynamicPropertyInfo)) As Type

        Dim myDomain As AppDomain = AppDomain.CurrentDomain
        Dim myAsmName As New AssemblyName("TempAssembly")
        Dim myAsmBuilder As AssemblyBuilder = myDomain.DefineDynamicAssembly(myAsmName, AssemblyBuilderAccess.RunAndCollect)

        Dim myModBuilder As ModuleBuilder = myAsmBuilder.DefineDynamicModule("TempModule")

        Dim myTypeBuilder As TypeBuilder = myModBuilder.DefineType("TempClass", TypeAttributes.Public)

        Dim constInfoMyObject1 As ConstructorInfo = myTypeBuilder.DefineDefaultConstructor(MethodAttributes.Public)

        For Each member As DynamicPropertyInfo In members

            ' Create the field and add it your class this will be a hidden field of your class 
            ' that holds the value of the property that you want to create
            Dim myBuildField As FieldBuilder = myTypeBuilder.DefineField("_" & member.UniqueId, member.DataType, FieldAttributes.Private)

            ' Create a property in your class
            Dim myPropertyName As PropertyBuilder = myTypeBuilder.DefineProperty( _
                    member.UniqueId, _
                    PropertyAttributes.HasDefault, _
                    member.DataType, _
                    Nothing)

            ' Create the 'Get' method of the property
            Dim getModifier As MethodAttributes = MethodAttributes.Family Or MethodAttributes.SpecialName Or _
                               MethodAttributes.HideBySig Or MethodAttributes.FamANDAssem

            ' Family (4) combined with FamANDAssem (2) gives access value 6, which is Public, so
            ' reflection and binding code outside the type can reach the accessors.
            Dim myPropertyGet As MethodBuilder = myTypeBuilder.DefineMethod( _
                 "get_" & member.UniqueId, _
                    getModifier, _
                    member.DataType, _
                    Type.EmptyTypes)

            Dim getMethodIL As ILGenerator = myPropertyGet.GetILGenerator()

            ' The getter loads the instance, reads its private backing field and returns it.
            getMethodIL.Emit(OpCodes.Ldarg_0)
            getMethodIL.Emit(OpCodes.Ldfld, myBuildField)
            getMethodIL.Emit(OpCodes.Ret)

            ' Create the 'Set' method of the property
            Dim setModifier As MethodAttributes = MethodAttributes.Family Or _
                 MethodAttributes.SpecialName Or MethodAttributes.HideBySig Or _
                 MethodAttributes.FamANDAssem

            Dim mySetMethod As MethodBuilder = myTypeBuilder.DefineMethod( _
                    "set_" & member.UniqueId, _
                    setModifier, _
                    Nothing, _
                    New Type() {member.DataType})

            Dim setMethodIL As ILGenerator = mySetMethod.GetILGenerator()

            ' The setter loads the instance and the incoming value, then stores the value into the
            ' backing field.
            setMethodIL.Emit(OpCodes.Ldarg_0)
            setMethodIL.Emit(OpCodes.Ldarg_1)
            setMethodIL.Emit(OpCodes.Stfld, myBuildField)
            setMethodIL.Emit(OpCodes.Ret)

            ' Map the methods created above (our property) to the property we just created
            myPropertyName.SetGetMethod(myPropertyGet)
            myPropertyName.SetSetMethod(mySetMethod)

            ' Set the displayname of the property
            Dim displayNameInfo As ConstructorInfo = GetType(System.ComponentModel.DisplayNameAttribute).GetConstructor(New Type() {GetType(String)})
            ' Passing the key to the DisplayNameAttribute constructor lets components that read
            ' that attribute show the original key instead of the ItemN identifier.
            Dim myCABDisplayName As CustomAttributeBuilder = New CustomAttributeBuilder(displayNameInfo, New Object() {member.DisplayName})

            myPropertyName.SetCustomAttribute(myCABDisplayName)

        Next

        Return myTypeBuilder.CreateType()
    End Function

    ''' <summary>
    ''' Returns Nothing, not an empty list, when there are no records. Keys are numbered in order of
    ''' first appearance. With records {A,B} and {B,C}, A becomes Item0, B becomes Item1 and C
    ''' becomes Item2, and the first object's Item2 stays Nothing because that record has no C.
    ''' </summary>
    Public Shared Function CreateRecords(ByVal records As List(Of Dictionary(Of String, String))) As List(Of Object)

        If records.Count = 0 Then
            Return Nothing
        End If

        Dim propertyNameToTempPropertyNameMap As Dictionary(Of String, DynamicPropertyInfo) = New Dictionary(Of String, DynamicPropertyInfo)

        Dim intNumDifferentProps As Integer = 0

        For Each record As Dictionary(Of String, String) In records
            For Each propertyName As String In record.Keys
                If Not propertyNameToTempPropertyNameMap.ContainsKey(propertyName) Then
                    ' Uses the count of keys seen so far, so numbering restarts at Item0 on every
                    ' call.
                    Dim tempPropertyName As String = String.Format("Item{0}", CStr(intNumDifferentProps))
                    propertyNameToTempPropertyNameMap.Add(propertyName, New DynamicPropertyInfo(tempPropertyName, "".GetType, propertyName))
                    intNumDifferentProps += 1
                End If
            Next
        Next

        Dim recordType As Type = DynamicRecordFactory.BuildType(propertyNameToTempPropertyNameMap.Values)

        Dim returnVal As New List(Of Object)

        For Each record As Dictionary(Of String, String) In records

            ' Every object comes from the same generated type, built once for this call.
            Dim item = Activator.CreateInstance(recordType)

            For Each dictionaryEntry As KeyValuePair(Of String, String) In record
                recordType.GetProperty(propertyNameToTempPropertyNameMap.Item(dictionaryEntry.Key).UniqueId).SetValue(item, dictionaryEntry.Value, Nothing)
            Next

            returnVal.Add(item)
        Next

        Return returnVal

    End Function

End Class
End Namespace
