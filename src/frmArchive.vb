' Partial Windows Forms class that declares the controls of the archive form and handles its
' construction and disposal. The declared controls include a toolbar, a folder tree view, a list
' view with name, id, status, creator, created and size columns, a background worker, a
' status-strip progress bar and a timer. The constructor builds everything through
' InitializeComponent, and Dispose releases the designer's component container before the base
' form cleans up.
Imports SONETManager
Partial Public Class frmArchive
    Inherits System.Windows.Forms.Form

   'Required by the Windows Form Designer
   Private components As System.ComponentModel.IContainer

   Friend WithEvents MainMenu As System.Windows.Forms.MainMenu
   Friend WithEvents tbMain As System.Windows.Forms.ToolBar
   Friend WithEvents ilToolbar As System.Windows.Forms.ImageList
   Friend WithEvents tbbList As System.Windows.Forms.ToolBarButton
   Friend WithEvents FBD As System.Windows.Forms.FolderBrowserDialog
   Friend WithEvents ilTreeSmall As System.Windows.Forms.ImageList
   Friend WithEvents btnOK As System.Windows.Forms.Button
   Friend WithEvents btnClose As System.Windows.Forms.Button
   Friend WithEvents SelAll As System.Windows.Forms.ToolBarButton
   Friend WithEvents tbbL As System.Windows.Forms.ToolBarButton
   Friend WithEvents tbbA As System.Windows.Forms.ToolBarButton
   Friend WithEvents tbbLog As System.Windows.Forms.ToolBarButton
   Friend WithEvents SC As System.Windows.Forms.SplitContainer
   Friend WithEvents tvVols As System.Windows.Forms.TreeView
   Friend WithEvents lvFldsDocs As System.Windows.Forms.ListView
   Friend WithEvents chName As System.Windows.Forms.ColumnHeader
   Friend WithEvents chId As System.Windows.Forms.ColumnHeader
   Friend WithEvents chStatus As System.Windows.Forms.ColumnHeader
   Friend WithEvents chCreatedBy As System.Windows.Forms.ColumnHeader
   Friend WithEvents chCreated As System.Windows.Forms.ColumnHeader
   Friend WithEvents chSize As System.Windows.Forms.ColumnHeader
   Friend WithEvents BW As System.ComponentModel.BackgroundWorker
   Friend WithEvents SS As System.Windows.Forms.StatusStrip
   Friend WithEvents TSPB As System.Windows.Forms.ToolStripProgressBar
   Friend WithEvents tFlashDir As System.Windows.Forms.Timer
   Friend WithEvents tbbArchive As System.Windows.Forms.ToolBarButton
   Friend WithEvents tbbRestore As System.Windows.Forms.ToolBarButton
   Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
   Friend WithEvents btnStartOver As System.Windows.Forms.Button
   Friend WithEvents lblDirections As System.Windows.Forms.Label
   Friend WithEvents tbbS1 As System.Windows.Forms.ToolBarButton

   ''' <summary>
   ''' Public reference to a progress form; it stays Nothing until something assigns it.
   ''' </summary>
   Public frProgres As frmProgres

   Private mvar_FOrder As FilterOrder
   Private bFldSize As Boolean
   ''' <summary>
   ''' These fields start as False, an empty ArrayList and 0 when the instance is created, before
   ''' the constructor body runs.
   ''' </summary>
   Private CanselSize As Boolean = False
   Private FldSizeArray As New System.Collections.ArrayList
   Private FlashCount As Integer
   Private LastIndex As Integer = 0

   Public Sub New()
      ' The base Form must exist before InitializeComponent creates and attaches the controls
      ' declared above.
      MyBase.New()
      ' This call is required by the Windows Form Designer.
      InitializeComponent()
      ' Add any initialization after the InitializeComponent() call.

   End Sub

   'Form overrides dispose to clean up the component list.
   Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
      ' Components are released only on an explicit Dispose; the Nothing check covers a form whose
      ' designer code never created the container.
      If disposing Then
         If Not (components Is Nothing) Then
            components.Dispose()
         End If
      End If
      ' Runs in both cases so the base Form releases its own handle and child controls.
      MyBase.Dispose(disposing)
   End Sub

End Class
