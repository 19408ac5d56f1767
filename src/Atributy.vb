' Supplies category, display-name and description attributes whose text comes from the
' BridaTia.Resource resources for the current UI culture. Each attribute builds a resource key
' from numeric category and property ids. All lookups go through AttributeResource, which turns a
' failed lookup into an empty string.
Imports System.ComponentModel
Imports System
Imports System.Resources
Imports System.Threading


Public Class AttributeResource
  Private Shared Res As ResourceManager = New ResourceManager("BridaTia.Resource", GetType(My.Resources.Resource).Assembly)

  ''' <summary>
  ''' Reads the thread's UI culture on each call, so text follows culture changes; any lookup
  ''' exception returns "".
  ''' </summary>
  Public Shared Function GetString(ByVal name As String)
    Try
      Return Res.GetString(name, Thread.CurrentThread.CurrentUICulture)
    Catch ex As Exception
      Return ""
    End Try
  End Function
End Class


Public Class LocalizedCategoryAttribute
  Inherits CategoryAttribute

  Private _categoryId As Integer
  Private ReadOnly name As String

  Public Sub New(ByVal CategoryId As Integer)
    _categoryId = CategoryId
    ' Category 3 reads the key Cfg_3.
    name = String.Format("Cfg_{0}", CategoryId)
  End Sub

  Protected Overrides Function GetLocalizedString(ByVal value As String) As String
    ' The passed value is ignored, so category 3 shows as "3 - " followed by the resource text.
    Return String.Format("{0} - {1}", _categoryId, AttributeResource.GetString(name))
  End Function

End Class


Public Class LocalizedDisplayNameAttribute
  Inherits DisplayNameAttribute

  Private _categoryId, _propertyId As Integer
  Private ReadOnly name As String

  Public Sub New(ByVal CategoryId As Integer, ByVal PropertyId As Integer)
    _categoryId = CategoryId
    _propertyId = PropertyId
    name = String.Format("Cfg_{0}_{1}", CategoryId, PropertyId)
  End Sub

  Public Overrides ReadOnly Property DisplayName() As String
    Get
      ' Category 3, property 2 reads the key Cfg_3_2 and shows as "3.2 - " followed by its text.
      Return String.Format("{0}.{1} - {2}", _categoryId, _propertyId, AttributeResource.GetString(name))
    End Get
  End Property

End Class


Public Class LocalizedDescriptionAttribute
  Inherits DescriptionAttribute

  Private ReadOnly name As String

  Public Sub New(ByVal CategoryId As Integer, ByVal PropertyId As Integer)
    ' The same ids give the key Cfg_3_2_desc, and the description has no numeric prefix.
    name = String.Format("Cfg_{0}_{1}_desc", CategoryId, PropertyId)
  End Sub

  Public Overrides ReadOnly Property Description() As String
    Get
      Return AttributeResource.GetString(name)
    End Get
  End Property
End Class
