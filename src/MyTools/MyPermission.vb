Namespace MyTools
''' <summary>
''' Keeps a Permissions flag value and four Boolean views of it in step.
''' </summary>
Public Class MyPermission

#Region "plugin usage --isCreatable/Updatable/Readable/Deletable"
  Private _permission As Permissions
  Private _isCreatable As Boolean = False
  Private _isReadable As Boolean = False
  Private _isUpdatable As Boolean = False
  Private _isDeletable As Boolean = False

  Public Property Permission() As Permissions
    Get
      Return _permission
    End Get
    Set(ByVal value As Permissions)
      ' The Boolean setters run after the store and add or clear their own bits: Create Or Read
      ' sets IsCreatable and IsReadable, clears the other two, and removes Update and Delete
      ' again.
      Me._permission = value
      Me.IsCreatable = (value And Permissions.Create) = Permissions.Create
      Me.IsReadable = (value And Permissions.Read) = Permissions.Read
      Me.IsUpdatable = (value And Permissions.Update) = Permissions.Update
      Me.IsDeletable = (value And Permissions.Delete) = Permissions.Delete
    End Set
  End Property

  ''' <summary>
  ''' Each Boolean setter updates both its field and the flag, so either side can be written.
  ''' </summary>
  Public Property IsCreatable() As Boolean
    Get
      Return _isCreatable
    End Get
    Set(ByVal value As Boolean)
      Me._isCreatable = value
      If value Then
        Me.AddPermissionFlag(Permissions.Create)
      Else
        Me.RemovePermissionFlag(Permissions.Create)
      End If
    End Set
  End Property

  Public Property IsReadable() As Boolean
    Get
      Return _isReadable
    End Get
    Set(ByVal value As Boolean)
      Me._isReadable = value
      If value Then
        Me.AddPermissionFlag(Permissions.Read)
      Else
        Me.RemovePermissionFlag(Permissions.Read)
      End If
    End Set
  End Property

  Public Property IsUpdatable() As Boolean
    Get
      Return _isUpdatable
    End Get
    Set(ByVal value As Boolean)
      Me._isUpdatable = value
      If value Then
        Me.AddPermissionFlag(Permissions.Update)
      Else
        Me.RemovePermissionFlag(Permissions.Update)
      End If
    End Set
  End Property

  Public Property IsDeletable() As Boolean
    Get
      Return _isDeletable
    End Get
    Set(ByVal value As Boolean)
      Me._isDeletable = value
      If value Then
        Me.AddPermissionFlag(Permissions.Delete)
      Else
        Me.RemovePermissionFlag(Permissions.Delete)
      End If
    End Set
  End Property

  ''' <summary>
  ''' Only the flag changes here; the Is* getters keep their old values until Permission is
  ''' reassigned.
  ''' </summary>
  Public Sub AddPermissionFlag(ByVal addFlag As Permissions)
    Me._permission = Me._permission Or addFlag
  End Sub

  Public Sub RemovePermissionFlag(ByVal removeFlag As Permissions)
    ' The mask keeps bits found in exactly one of All and removeFlag, so a flag inside All is
    ' cleared and a bit in neither is dropped too.
    Me._permission = Me._permission And (Permissions.All Xor removeFlag)
  End Sub
#End Region

End Class
End Namespace
