''' <summary>
''' Holds two read-only strings, a location and a class name, that are set once through the
''' constructor and cannot change afterwards.
''' </summary>
Public Class PluginInfo

	Private ReadOnly _location As String
	Private ReadOnly _className As String


	Public Sub New(ByVal path As String, ByVal cls As String)
		_location = path
		_className = cls
	End Sub

	Public ReadOnly Property Location() As String
		Get
			Return (_location)
		End Get
	End Property

	Public ReadOnly Property ClassName() As String
		Get
			Return (_className)
		End Get
	End Property

End Class
