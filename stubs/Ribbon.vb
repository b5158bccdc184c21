' Stand-in for the ribbon control library that Form1 uses, which no registry serves: only the types
' and members that Form1 and its designer use. It shows the tabs, their panels and the panels'
' buttons (text and image) and raises the buttons' Click.
Imports System.Drawing

Namespace System.Windows.Forms
    Public Enum RibbonOrbStyle
        Office_2007
        Office_2010
        Office_2013
    End Enum

    Public Enum RibbonTheme
        Normal
        Blue
    End Enum

    Public Class Ribbon
        Inherits TabControl
        Public Property CaptionBarVisible As Boolean
        Public Property Minimized As Boolean
        Public Property OrbImage As Image
        Public Property OrbStyle As RibbonOrbStyle
        Public Property OrbVisible As Boolean
        Public Property RibbonTabFont As Font
        Public Property TabsMargin As Padding
        Public Property ThemeColor As RibbonTheme
        Public ReadOnly Property OrbDropDown As New RibbonOrbDropDown

        Public ReadOnly Property Tabs As TabPageCollection
            Get
                Return TabPages
            End Get
        End Property
    End Class

    Public Class RibbonOrbDropDown
        Inherits Control
        Public Property BorderRoundness As Integer
    End Class

    Public Class RibbonTab
        Inherits TabPage
        Private ReadOnly strip As New FlowLayoutPanel With {.Dock = DockStyle.Fill}

        Public Sub New()
            Controls.Add(strip)
        End Sub

        Public ReadOnly Property Panels As ControlCollection
            Get
                Return strip.Controls
            End Get
        End Property
    End Class

    Public Class RibbonPanel
        Inherits GroupBox
        Private ReadOnly row As New FlowLayoutPanel With {.Location = New Point(3, 16), .AutoSize = True, .WrapContents = False}

        Public Sub New()
            AutoSize = True
            AutoSizeMode = AutoSizeMode.GrowAndShrink
            Controls.Add(row)
        End Sub

        Public Property ButtonMoreVisible As Boolean

        Public ReadOnly Property Items As ControlCollection
            Get
                Return row.Controls
            End Get
        End Property

        ' A panel's Enabled also enables or disables each of its items.
        Public Shadows Property Enabled As Boolean
            Get
                Return MyBase.Enabled
            End Get
            Set(value As Boolean)
                MyBase.Enabled = value
                For Each item As Control In Items
                    item.Enabled = value
                Next
            End Set
        End Property
    End Class

    Public Class RibbonButton
        Inherits Button
        Public Property SmallImage As Image

        Public Sub New()
            AutoSize = True
            TextImageRelation = TextImageRelation.ImageAboveText
        End Sub
    End Class

    Public Class RibbonSeparator
        Inherits Label

        Public Sub New()
            BorderStyle = BorderStyle.Fixed3D
            Size = New Size(2, 60)
        End Sub
    End Class
End Namespace
