' Generates a class at run time with Reflection.Emit. The class has a public parameterless
' constructor plus one read/write property, backed by a private field, for each name and type in a
' dictionary, so data whose columns are known only at run time can get a concrete type.
' CreateTypeForBrowse defines a run-only dynamic assembly in the current AppDomain on each call
' and passes every entry to CreateProperty before finishing the type. AddProperty builds a
' property declaration in a CodeDom class model instead.
Imports System.CodeDom
Imports System.Reflection
Imports System.Reflection.Emit

Namespace Prilelia.Excelerator.Sage200.Shared
Module CustomTypeBuilder

    Private Sub AddProperty(ByVal propName As String, ByVal propType As Type, ByVal classType As CodeTypeDeclaration)
        Dim prop As New CodeMemberProperty
        ' The property is public and non-virtual; it is a declaration only, with no accessor
        ' bodies added.
        prop.Attributes = MemberAttributes.Public Or MemberAttributes.Final
        prop.Name = propName
        prop.HasGet = True
        prop.HasSet = True
        prop.Type = New CodeTypeReference(propType)
        classType.Members.Add(prop)
    End Sub

    Public Function CreateTypeForBrowse(ByVal properties As IDictionary(Of String, Type), ByVal className As String) As Type
        Dim an As New AssemblyName("CustomBrowseType")
        Dim assemblyBuilder As AssemblyBuilder = System.AppDomain.CurrentDomain.DefineDynamicAssembly(an, AssemblyBuilderAccess.Run)
        Dim moduleBuilder As ModuleBuilder = assemblyBuilder.DefineDynamicModule("CustomBrowseType")
        ' The type takes the assembly's name, so each call yields a new assembly with a same-named
        ' type; e.g. {"Code": String, "Balance": Decimal} gives properties Code and Balance over
        ' fields _Code and _Balance.
        Dim typeBuilder As TypeBuilder = moduleBuilder.DefineType(an.FullName, TypeAttributes.Public Or TypeAttributes.AutoClass, Nothing)
        typeBuilder.DefineDefaultConstructor(MethodAttributes.Public)
        For Each kvp In properties
            CreateProperty(kvp.Key, kvp.Value, typeBuilder)
        Next
        ' CreateType must come after all properties are defined; the finished type accepts no
        ' further members.
        Return typeBuilder.CreateType()
    End Function

    Public Sub CreateProperty(ByVal propName As String, ByVal propType As Type, ByVal typeBuilder As TypeBuilder)
        Dim fieldBuilder As FieldBuilder = typeBuilder.DefineField("_" & propName, propType, FieldAttributes.Private)
        Dim propertyBuilder As PropertyBuilder = typeBuilder.DefineProperty(propName, PropertyAttributes.HasDefault, propType, Nothing)
        Dim getMethodBuilder As MethodBuilder = typeBuilder.DefineMethod("get_" + propName,
                                                                         MethodAttributes.Public Or
                                                                         MethodAttributes.SpecialName Or
                                                                         MethodAttributes.HideBySig,
                                                                         propType, Type.EmptyTypes)
        Dim getIl = getMethodBuilder.GetILGenerator()
        ' The getter loads the instance, reads the backing field and returns it.
        getIl.Emit(OpCodes.Ldarg_0)
        getIl.Emit(OpCodes.Ldfld, fieldBuilder)
        getIl.Emit(OpCodes.Ret)

        Dim setMethodBuilder As MethodBuilder = typeBuilder.DefineMethod("set_" + propName,
                                                                         MethodAttributes.Public Or
                                                                         MethodAttributes.SpecialName Or
                                                                         MethodAttributes.HideBySig,
                                                                         Nothing, New Type() {propType})

        Dim setIl As ILGenerator = setMethodBuilder.GetILGenerator()
        Dim modifyProperty As Label = setIl.DefineLabel()
        Dim exitSet As Label = setIl.DefineLabel()

        setIl.MarkLabel(modifyProperty)
        ' The setter loads the instance and the incoming value, then stores the value in the
        ' backing field.
        setIl.Emit(OpCodes.Ldarg_0)
        setIl.Emit(OpCodes.Ldarg_1)
        setIl.Emit(OpCodes.Stfld, fieldBuilder)

        setIl.Emit(OpCodes.Nop)
        setIl.MarkLabel(exitSet)
        setIl.Emit(OpCodes.Ret)

        ' Attaching the accessors makes reflection see a property rather than two loose methods.
        propertyBuilder.SetGetMethod(getMethodBuilder)
        propertyBuilder.SetSetMethod(setMethodBuilder)
    End Sub
End Module

End Namespace
