Option Strict On

Namespace Support

	Friend Class ByteBuffers
		Private Shared ReadOnly syncRoot As Object

		Private Shared ReadOnly dx_MaxDimValue As Integer
		Private Shared ReadOnly dy_MinDimValue As Integer

		Private Shared ReadOnly streamFieldIn As System.IO.MemoryStream = Nothing
		Private Shared ReadOnly streamFieldOut As System.IO.MemoryStream = Nothing

		Private Shared ReadOnly dy_out_keysource As Byte

		''' <summary>
		''' A shared constructor runs once, before the class is first used; shared ReadOnly fields
		''' can be assigned only here or at declaration.
		''' </summary>
		Shared Sub New()
			dx_MaxDimValue = Int32.MaxValue
			dy_MinDimValue = Int32.MinValue
			streamFieldIn = New System.IO.MemoryStream(0)
			streamFieldOut = New System.IO.MemoryStream(0)
			syncRoot = New Object()
		End Sub

		Public Sub New()

		End Sub

		''' <summary>
		''' Decodes nothing: the result is always empty.
		''' </summary>
		Friend Shared Function Decode(ByVal key As Integer, ByVal source As System.IO.Stream) As Byte()
			Return New Byte() {}
		End Function
	End Class

	Friend Class FontHolder
		''' <summary>
		''' Read from resources each time an instance is created.
		''' </summary>
		Private m_FontName As String = ResourceLoader.GetString(17792)
		Private Const c_FallbackFont As String = "Trebuchet MS"
		Public Sub New()

		End Sub
	End Class
End Namespace
