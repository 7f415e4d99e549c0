Imports System.Data
Imports System.Reflection

Namespace MyTools
''' <summary>
''' 更新实体的帮助类
''' </summary>
''' <typeparam name="T"></typeparam>
''' <remarks></remarks>
Public Class ModelHelper(Of T As {New})
  ''' <summary>
  ''' 将DataRow 转成泛型实体
  ''' </summary>
  ''' <param name="dr">数据行</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Public Shared Function ConvertModel(ByVal dr As DataRow) As T
    Dim Model As New T
    Dim CurrentType As Type = Model.GetType()
    For Each p As Reflection.PropertyInfo In CurrentType.GetProperties()
      p.SetValue(Model, ModelHelper(Of T).GetDefaultValue(dr(p.Name), p.PropertyType), Nothing)
    Next
    Return Model
  End Function

  ''' <summary>
  ''' 根据属性类型，将数据库可空类型转成默认类型
  ''' </summary>
  ''' <param name="obj">要转的值</param>
  ''' <param name="targetType">指定的类型</param>
  ''' <returns></returns>
  ''' <remarks></remarks>
  Private Shared Function GetDefaultValue(ByVal obj As Object, ByVal targetType As Type) As Object
    If IsDBNull(obj) Then
      obj = Nothing
    ElseIf obj IsNot Nothing Then
      obj = Convert.ChangeType(obj, If(Nullable.GetUnderlyingType(targetType), targetType))
    End If
    Return obj
  End Function
End Class
End Namespace
