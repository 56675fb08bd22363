' Keeps a PropertyGrid in step with a form designer. Assigning a designer stores its selection
' service, shows the designed form and gives the grid a site that forwards service requests to the
' designer host. Later selection changes load the selected components into the grid, and the
' designed form is shown whenever nothing is selected. Assigning Nothing detaches the grid.
Imports System.ComponentModel
Imports System.ComponentModel.Design

Partial Public Class PropertyWindow
	Private vDesigner As Greatis.FormDesigner.Designer = Nothing
	Private WithEvents ss As ISelectionService

	Public Sub New()
		'
		' Required for Windows Form Designer support
		'
		InitializeComponent()
	End Sub

	Public WriteOnly Property Designer() As Greatis.FormDesigner.Designer
		Set(ByVal Value As Greatis.FormDesigner.Designer)
			If Not Value Is Nothing Then
				vDesigner = Value
				' The service goes into a WithEvents field, so this assignment hooks
				' ss_SelectionChanged and setting the field to Nothing unhooks it.
				Me.ss = CType(Value.DesignerHost.GetService(GetType(ISelectionService)), ISelectionService)
				Me.propertyGrid.SelectedObject = vDesigner.DesignedForm
				Me.propertyGrid.Site = New PropertyGridSite(Value.DesignerHost)
			Else
				Me.propertyGrid.Site = Nothing
				If Not vDesigner Is Nothing Then
					Me.ss = Nothing
					vDesigner = Nothing
					Me.propertyGrid.SelectedObject = Nothing
				End If
			End If
		End Set
	End Property

	Private Sub ss_SelectionChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ss.SelectionChanged
		If ss.SelectionCount = 0 Then
			propertyGrid.SelectedObject = vDesigner.DesignedForm
		Else
			' SelectedObjects needs an Object array, so the selection is copied into one sized to
			' the count: three selected controls give three elements.
			Dim os As Array = Array.CreateInstance(GetType(Object), ss.SelectionCount)
			ss.GetSelectedComponents.CopyTo(os, 0)
			propertyGrid.SelectedObjects = CType(os, Object())
		End If
	End Sub

	Private Sub propertyGrid_SelectedObjectsChanged(ByVal sender As Object, ByVal e As EventArgs) Handles propertyGrid.SelectedObjectsChanged
		' This refills an emptied grid with the form, but only while a designer and its form
		' exist.
		If propertyGrid.SelectedObjects.Length = 0 And Not vDesigner Is Nothing AndAlso Not vDesigner.DesignedForm Is Nothing Then
			propertyGrid.SelectedObject = vDesigner.DesignedForm
		End If
	End Sub
End Class

Class PropertyGridSite : Implements ISite
	Private sp As IServiceProvider

	Public Sub New(ByVal spVar As IServiceProvider)
		sp = spVar
	End Sub

	''' <summary>
	''' The site supplies services only; it reports no component, container or name, and design mode
	''' is off.
	''' </summary>
	Public ReadOnly Property Component As System.ComponentModel.IComponent Implements System.ComponentModel.ISite.Component
		Get
			Return Nothing
		End Get
	End Property

	Public ReadOnly Property Container As System.ComponentModel.IContainer Implements System.ComponentModel.ISite.Container
		Get
			Return Nothing
		End Get
	End Property

	Public ReadOnly Property DesignMode As Boolean Implements System.ComponentModel.ISite.DesignMode
		Get
			Return False
		End Get
	End Property

	Public Property Name As String Implements System.ComponentModel.ISite.Name
		Get
			Return Nothing
		End Get
		Set(ByVal Value As String)
		End Set
	End Property

	Public Function GetService(ByVal serviceType As System.Type) As Object Implements System.IServiceProvider.GetService
		' With no provider, every lookup returns Nothing.
		If Not sp Is Nothing Then Return sp.GetService(serviceType)
		Return Nothing
	End Function 'GetService
End Class
