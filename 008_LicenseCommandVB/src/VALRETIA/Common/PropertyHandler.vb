Namespace LicenseCommandVB.VALRETIA.Common
''' <summary>
''' Action performed on the value of a property
''' </summary>
''' <remarks></remarks>
Public Delegate Function PropActionDel(Val As Object) As Object
End Namespace
