Imports System.Reflection

'******************************************************************************
' Reflection
'
' Reflects over ProntoLib to build a list of all of the Public methods it
' exposes.
'******************************************************************************
Public Class Reflection
  Private Shared methodHashtable As Hashtable

  ' Builds a list of all methods publicly available in namespace ProntoLib
  Public Shared Function ReflectProntoLib() As Hashtable
    ' Each call starts a new table, so an earlier call's results are never merged in.
    methodHashtable = New Hashtable

    Dim assem As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom("ProntoLib.dll")
    Dim types As System.Type() = GetTypesInNamespace(assem, "ProntoLib")
    ' With no classes this returns Nothing rather than an empty table.
    If types.Length < 1 Then
      Return Nothing
    End If

    Dim x As Integer
    For x = 0 To types.Length - 1
      ' Uses the assembly-qualified name so Type.GetType can resolve the type from the loaded
      ' assembly.
      Dim className As String = types(x).AssemblyQualifiedName
      GetMethods(className)
    Next

    Return methodHashtable
  End Function

  ' Returns and array of all types in ProntoLib
  Private Shared Function GetTypesInNamespace(ByVal assembly As Assembly, ByVal nmSpace As String) As System.Type()
    ' Ordinal equality keeps only the exact "ProntoLib" namespace; types in nested namespaces are
    ' left out.
    Return assembly.GetTypes().Where( _
      Function(t) t.IsClass And _
      String.Equals(t.Namespace, nmSpace, StringComparison.Ordinal)).ToArray()
  End Function

  ' Retrieves an array of MethodInfo (containing information about each method)
  ' Pass in the string (identical to ASP.NET and URL string) that provides the
  ' complete "namespace.classname, assemblyname" information.
  Private Shared Sub GetMethods(ByVal className As String)
    ' Note that this   = Type.GetType() not  = Assembly.GetType()
    Dim t As Type = Type.GetType(className)

    'Get all public methods of this class
    Dim mInfos As MethodInfo() = t.GetMethods(BindingFlags.Public Or BindingFlags.Static)
    Dim mInfo As MethodInfo
    For Each mInfo In mInfos
      AddMethodToHashTable(mInfo)
    Next
  End Sub

  ' Adds a given method "mi" to our methodHashTable
  Private Shared Sub AddMethodToHashTable(ByVal mi As MethodInfo)
    ' Overloads produce the same "Class.Method" key, so only the last one enumerated stays in the
    ' table.
    Dim key As String = mi.DeclaringType.Name & "." & mi.Name
    ' The table is keyed by the "Class.Method" string itself.
    methodHashtable(key) = mi
  End Sub
End Class
