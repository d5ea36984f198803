' WPF helpers that walk visual and logical trees to find ancestors or descendants by type or name,
' and that reach the native window through its HWND to change title-bar buttons or look up its
' screen. The tree searches are recursive and depth-first, so a parent is visited before its
' descendants. The search up the tree is built on GetParentObject, which chooses between logical
' and visual parents. ConvertFromBase64 and ConvertToBase64 turn image bytes into Base64 and back.
Imports System.Collections.Generic
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Windows.Media
Imports System.Windows
Imports System.IO
Imports System.Runtime.CompilerServices

Namespace Extensions
	Public Module WPFExtensions

		''' <summary>
		''' Win32 index of the window style in GetWindowLong and SetWindowLong; the two masks are
		''' the style bits for the maximize and minimize boxes.
		''' </summary>
		Private Const GWL_STYLE As Integer = -16
		Private Const WS_MAXIMIZEBOX As Integer = &H10000
		Private Const WS_MINIMIZEBOX As Integer = &H20000

		<Extension()>
		Public Function GetScreen(window As Window) As System.Windows.Forms.Screen
			Return (System.Windows.Forms.Screen.FromHandle(New System.Windows.Interop.WindowInteropHelper(window).Handle))
		End Function

		<Extension()>
		Public Sub SetCornerRadius(ByRef cr As CornerRadius, bottomLeft As Double, bottomRight As Double, topRight As Double, topLeft As Double)
			cr.BottomLeft = bottomLeft
			cr.BottomRight = bottomRight
			cr.TopRight = topRight
			cr.TopLeft = topLeft
		End Sub
		<Extension()>
		Public Sub SetCornerRadius(ByRef cr As CornerRadius, value As Double)
			cr.BottomLeft = value
			cr.BottomRight = value
			cr.TopRight = value
			cr.TopLeft = value
		End Sub

		<Extension()>
		Public Function FindAncestor(Of T As Visual)(child As Visual) As T
			Dim parentObject As DependencyObject = VisualTreeHelper.GetParent(child)
			While parentObject IsNot Nothing AndAlso Not TypeOf parentObject Is T
				parentObject = VisualTreeHelper.GetParent(parentObject)

			End While
			Return TryCast(parentObject, T)
		End Function
		<Extension()>
		Public Sub HideMinimizeAndMaximizeButtons(window As Window)
			Dim hwnd As IntPtr = New System.Windows.Interop.WindowInteropHelper(window).Handle
			Dim currentStyle As Integer = NativeMethods.GetWindowLong(hwnd, GWL_STYLE)

			NativeMethods.SetWindowLong(hwnd, GWL_STYLE, (currentStyle And Not WS_MAXIMIZEBOX) And Not WS_MINIMIZEBOX)
		End Sub

		<Extension()>
		Public Sub HideMaximizeButton(window As Window)
			Dim hwnd As IntPtr = New System.Windows.Interop.WindowInteropHelper(window).Handle
			Dim currentStyle As Integer = NativeMethods.GetWindowLong(hwnd, GWL_STYLE)

			NativeMethods.SetWindowLong(hwnd, GWL_STYLE, currentStyle And Not WS_MAXIMIZEBOX)
		End Sub

		<Extension()>
		Public Sub HideMinimizeButton(window As Window)
			Dim hwnd As IntPtr = New System.Windows.Interop.WindowInteropHelper(window).Handle
			Dim currentStyle As Integer = NativeMethods.GetWindowLong(hwnd, GWL_STYLE)

			NativeMethods.SetWindowLong(hwnd, GWL_STYLE, currentStyle And Not WS_MINIMIZEBOX)
		End Sub

		<Extension>
		Public Function GetChild(ByRef parent As FrameworkElement, name As String) As FrameworkElement
			If parent.Name = name Then
				Return parent
			Else
				For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(parent) - 1
					Dim element As FrameworkElement = TryCast(VisualTreeHelper.GetChild(parent, i), FrameworkElement)
					If element Is Nothing Then Continue For
					Dim result = GetChild(element, name)
					If result IsNot Nothing Then Return result
				Next
				Return Nothing
			End If
		End Function

		<Extension>
		Public Function GetChildren(ByRef parent As FrameworkElement, name As String) As List(Of Object)
			Dim list As New List(Of Object)()
			If parent.Name = name Then
				list.Add(parent)
			End If
			For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(parent) - 1

				If TypeOf parent Is FrameworkElement Then
					Dim child = TryCast(VisualTreeHelper.GetChild(parent, i), FrameworkElement)
					If child Is Nothing Then
						Continue For
					End If

					Dim childList = GetChildren(child, name)
					list.AddRange(childList)
				End If
			Next
			Return list
		End Function

		<Extension>
		Public Function GetChildren(Of T As Class)(ByRef parent As Visual) As List(Of T)
			Dim list As New List(Of T)()
			If parent Is Nothing Then Return list
			For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(parent) - 1

				' The children of a Viewport3DVisual are Visual3D objects, which the DirectCast to
				' Visual could not convert.
				If Not TypeOf parent Is System.Windows.Media.Media3D.Viewport3DVisual Then

					Dim child = DirectCast(VisualTreeHelper.GetChild(parent, i), Visual)
					If TryCast(child, T) IsNot Nothing Then
						list.Add(TryCast(child, T))
					End If
					If VisualTreeHelper.GetChildrenCount(child) > 0 Then
						list.AddRange(GetChildren(Of T)(child))
					End If
				End If
			Next
			Return list
		End Function

		<Extension>
		Public Function GetVisualChildren(Of T As Visual)(ByRef parent As Visual) As List(Of T)
			Dim list As New List(Of T)()
			If parent Is Nothing Then Return list
			For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(parent) - 1
				Dim child = TryCast(VisualTreeHelper.GetChild(parent, i), Visual)
				If TryCast(child, T) IsNot Nothing Then
					list.Add(CType(child, T))
				End If
				If child IsNot Nothing AndAlso VisualTreeHelper.GetChildrenCount(child) > 0 Then
					list.AddRange(GetVisualChildren(Of T)(child))
				End If
			Next
			Return list
		End Function
		<Extension>
		Public Function GetVisualChild(Of T As Visual)(ByRef parent As Visual) As T
			If parent Is Nothing Then Return Nothing
			Dim child As T = Nothing
			For i As Integer = 0 To VisualTreeHelper.GetChildrenCount(parent) - 1
				Dim v As Visual = TryCast(VisualTreeHelper.GetChild(parent, i), Visual)
				child = TryCast(v, T)
				If child Is Nothing Then
					child = GetVisualChild(Of T)(v)
				End If
				If child IsNot Nothing Then
					Exit For
				End If
			Next
			Return child
		End Function

		<Extension>
		Public Function GetLogicalChildren(Of T As Class)(ByRef parent As Visual) As List(Of T)
			Dim list As New List(Of T)()
			If parent Is Nothing Then Return list
			For Each o As Object In LogicalTreeHelper.GetChildren(parent)
				If TryCast(o, T) IsNot Nothing Then
					list.Add(TryCast(o, T))
				End If
				If TypeOf o Is Visual Then
					list.AddRange(GetLogicalChildren(Of T)(DirectCast(o, Visual)))
				End If
			Next
			Return list
		End Function

		<Extension>
		Public Function GetParentObject(child As DependencyObject) As DependencyObject
			If child Is Nothing Then
				Return Nothing
			End If

			'handle content elements separately
			Dim contentElement As ContentElement = TryCast(child, ContentElement)
			If contentElement IsNot Nothing Then
				Dim parent As DependencyObject = ContentOperations.GetParent(contentElement)
				If parent IsNot Nothing Then Return parent

				Dim fce As FrameworkContentElement = TryCast(contentElement, FrameworkContentElement)
				Return If(fce Is Nothing, Nothing, fce.Parent)
			End If

			'also try searching for parent in framework elements (such as DockPanel, etc)
			Dim frameworkElement As FrameworkElement = TryCast(child, FrameworkElement)
			If frameworkElement IsNot Nothing Then
				' The logical parent is preferred. Elements without one, such as parts created
				' from a template, fall through to the visual parent below.
				Dim parent As DependencyObject = frameworkElement.Parent
				If parent IsNot Nothing Then Return parent
			End If

			'if it's not a ContentElement/FrameworkElement, rely on VisualTreeHelper
			Return VisualTreeHelper.GetParent(child)
		End Function

		<Extension>
		Public Function TryFindParent(Of T As DependencyObject)(ByVal child As DependencyObject) As T
			'get parent item
			Dim parentObject As DependencyObject = GetParentObject(child)

			'we've reached the end of the tree
			If parentObject Is Nothing Then
				Return Nothing
			End If

			'check if the parent matches the type we're looking for
			Dim parent As T = TryCast(parentObject, T)
			If parent IsNot Nothing Then
				Return parent
			Else
				'use recursion to proceed with next level
				Return TryFindParent(Of T)(parentObject)
			End If
		End Function

		<Extension>
		Public Function GetXName(obj As Object) As String
			Dim fe = TryCast(obj, FrameworkElement)
			If fe IsNot Nothing Then
				Return fe.Name
			End If
			Try
				Return DirectCast(obj.[GetType]().GetProperty("Name").GetValue(obj, Nothing), String)
			Catch
				Try
					Return DirectCast(obj.[GetType]().GetField("Name").GetValue(obj), String)
				Catch
					Return Nothing
				End Try
			End Try
		End Function

		<Extension>
		Public Function TryFindParentByName(Of T As FrameworkElement)(ByVal child As FrameworkElement, ByVal name As String) As T
			'get parent item
			Dim parentObject As DependencyObject = GetParentObject(child)

			'we've reached the end of the tree
			If parentObject Is Nothing Then
				Return Nothing
			End If

			'check if the parent matches the type we're looking for
			Dim parent As T = TryCast(parentObject, T)
			If parent IsNot Nothing AndAlso parent.Name = name Then
				Return parent
			Else
				'use recursion to proceed with next level
				Return TryFindParentByName(Of T)(CType(parentObject, FrameworkElement), name)
			End If
		End Function

		<Extension>
		Public Function ConvertToBase64(image As System.Windows.Media.Imaging.BitmapImage) As String
			'Store the bitmap source as base64 string
			Dim base64String As New System.Text.StringBuilder()
			Dim byteBuffer As Byte() = New Byte(4095) {}
			Dim imageBytes As New MemoryStream()
			Dim bytesRead As Integer = image.StreamSource.Read(byteBuffer, 0, byteBuffer.Length)

			While bytesRead <> 0
				imageBytes.Write(byteBuffer, 0, bytesRead)
				bytesRead = image.StreamSource.Read(byteBuffer, 0, byteBuffer.Length)
			End While
			base64String.Append(Convert.ToBase64String(imageBytes.ToArray()))

			Return base64String.ToString()
		End Function

		<Extension>
		Public Function ConvertFromBase64(base64String As String) As System.Windows.Media.Imaging.BitmapImage

			Dim imageBytes As Byte() = Convert.FromBase64String(base64String)
			Dim bmpSrc = New System.Windows.Media.Imaging.BitmapImage()
			With bmpSrc
				.BeginInit()
				.StreamSource = New MemoryStream(imageBytes)
				.EndInit()

				' Freezing makes the bitmap read-only and usable from threads other than the one
				' that created it.
				If .CanFreeze Then .Freeze()
			End With
			Return bmpSrc
		End Function

	End Module

End Namespace
