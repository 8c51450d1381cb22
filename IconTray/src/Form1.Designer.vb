Option Strict On
Imports System.Drawing.Text
Imports System.Security.Permissions
Imports System.Environment
Imports System.Globalization
Imports System.IO.Path
Imports System.Threading
Imports ZALDEMEX_ClassLibrary.HelperFunctionsClass
Imports Microsoft.Win32

Partial Public Class Form1
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.lblDayOfWeek = New System.Windows.Forms.Label
        Me.lblDate = New System.Windows.Forms.Label
        Me.lblMonth = New System.Windows.Forms.Label
        Me.cboDay = New System.Windows.Forms.ComboBox
        Me.cboDate = New System.Windows.Forms.ComboBox
        Me.cboMonth = New System.Windows.Forms.ComboBox
        Me.MainMenu1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.MenuItem1 = New System.Windows.Forms.MenuItem
        Me.MenuItem19 = New System.Windows.Forms.MenuItem
        Me.MenuItem20 = New System.Windows.Forms.MenuItem
        Me.MenuItem24 = New System.Windows.Forms.MenuItem
        Me.MenuItem25 = New System.Windows.Forms.MenuItem
        Me.MenuItem2 = New System.Windows.Forms.MenuItem
        Me.MenuItem26 = New System.Windows.Forms.MenuItem
        Me.MenuItem27 = New System.Windows.Forms.MenuItem
        Me.MenuItem28 = New System.Windows.Forms.MenuItem
        Me.MenuItem29 = New System.Windows.Forms.MenuItem
        Me.mnuSecurity = New System.Windows.Forms.MenuItem
        Me.mnuSetPassword = New System.Windows.Forms.MenuItem
        Me.MenuItem4 = New System.Windows.Forms.MenuItem
        Me.MenuItem8 = New System.Windows.Forms.MenuItem
        Me.MenuItem12 = New System.Windows.Forms.MenuItem
        Me.MenuItem9 = New System.Windows.Forms.MenuItem
        Me.MenuItem10 = New System.Windows.Forms.MenuItem
        Me.MenuItem11 = New System.Windows.Forms.MenuItem
        Me.MenuItem5 = New System.Windows.Forms.MenuItem
        Me.nfiDateOfMonth = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.ctmPopUp = New System.Windows.Forms.ContextMenu
        Me.MenuItem21 = New System.Windows.Forms.MenuItem
        Me.MenuItem22 = New System.Windows.Forms.MenuItem
        Me.MenuItem13 = New System.Windows.Forms.MenuItem
        Me.MenuItem17 = New System.Windows.Forms.MenuItem
        Me.MenuItem14 = New System.Windows.Forms.MenuItem
        Me.MenuItem23 = New System.Windows.Forms.MenuItem
        Me.MenuItem15 = New System.Windows.Forms.MenuItem
        Me.MenuItem16 = New System.Windows.Forms.MenuItem
        Me.MenuItem18 = New System.Windows.Forms.MenuItem
        Me.MenuItem6 = New System.Windows.Forms.MenuItem
        Me.MenuItem7 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.nfiDayOfWeek = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.nfiMonth = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.btnRemoveImages = New System.Windows.Forms.Button
        Me.btnClearWallpapersList = New System.Windows.Forms.Button
        Me.nfiExplorer = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.nfiDOS = New System.Windows.Forms.NotifyIcon(Me.components)
        Me.btnSelectImages = New System.Windows.Forms.Button
        Me.lblDesktopWallPapers = New System.Windows.Forms.Label
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar
        Me.btnFonts = New System.Windows.Forms.Button
        Me.lblForeColor = New System.Windows.Forms.Label
        Me.lblBackColor = New System.Windows.Forms.Label
        Me.FontDialog1 = New System.Windows.Forms.FontDialog
        Me.ColorDialog1 = New System.Windows.Forms.ColorDialog
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnSelectFolder = New System.Windows.Forms.Button
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button2 = New System.Windows.Forms.Button
        Me.btnClearCategories = New System.Windows.Forms.Button
        Me.btnSetWallPaper = New System.Windows.Forms.Button
        Me.lstWallPapers = New System.Windows.Forms.ListBox
        Me.chkAllowMultiplePreviewImages = New System.Windows.Forms.CheckBox
        Me.lstCategories = New System.Windows.Forms.ListBox
        Me.chkAllowDuplicateWallpapers = New System.Windows.Forms.CheckBox
        Me.btnSlideShow = New System.Windows.Forms.Button
        Me.cboSlideShowInterval = New System.Windows.Forms.ComboBox
        Me.cboWallpaperInterval = New System.Windows.Forms.ComboBox
        Me.cboTrayIconColors = New System.Windows.Forms.ComboBox
        Me.cboPCType = New System.Windows.Forms.ComboBox
        Me.cboResizeMode = New System.Windows.Forms.ComboBox
        Me.btnDeleteFile = New System.Windows.Forms.Button
        Me.chkPasswordRequired = New System.Windows.Forms.CheckBox
        Me.Button3 = New System.Windows.Forms.Button
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.lblWallpaperCategories = New System.Windows.Forms.Label
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.Label2 = New System.Windows.Forms.Label
        Me.lblTrayICOColors = New System.Windows.Forms.Label
        Me.lblSlideShowInterval = New System.Windows.Forms.Label
        Me.TimerSlideShow = New System.Windows.Forms.Timer(Me.components)
        Me.aTimerDateTime = New System.Windows.Forms.Timer(Me.components)
        Me.lblImageProperties = New System.Windows.Forms.Label
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.Panel1.SuspendLayout()
        Me.Panel2.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel1.Controls.Add(Me.lblDayOfWeek)
        Me.Panel1.Controls.Add(Me.lblDate)
        Me.Panel1.Controls.Add(Me.lblMonth)
        Me.Panel1.Controls.Add(Me.cboDay)
        Me.Panel1.Controls.Add(Me.cboDate)
        Me.Panel1.Controls.Add(Me.cboMonth)
        Me.Panel1.Location = New System.Drawing.Point(8, 32)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(160, 104)
        Me.Panel1.TabIndex = 15
        '
        'lblDayOfWeek
        '
        Me.lblDayOfWeek.Location = New System.Drawing.Point(79, 8)
        Me.lblDayOfWeek.Name = "lblDayOfWeek"
        Me.lblDayOfWeek.Size = New System.Drawing.Size(80, 23)
        Me.lblDayOfWeek.TabIndex = 5
        Me.lblDayOfWeek.Text = "Day of Week"
        Me.lblDayOfWeek.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblDate
        '
        Me.lblDate.Location = New System.Drawing.Point(79, 72)
        Me.lblDate.Name = "lblDate"
        Me.lblDate.Size = New System.Drawing.Size(80, 23)
        Me.lblDate.TabIndex = 4
        Me.lblDate.Text = "Date of Month"
        Me.lblDate.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'lblMonth
        '
        Me.lblMonth.Location = New System.Drawing.Point(79, 40)
        Me.lblMonth.Name = "lblMonth"
        Me.lblMonth.Size = New System.Drawing.Size(80, 23)
        Me.lblMonth.TabIndex = 3
        Me.lblMonth.Text = "Month"
        Me.lblMonth.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'cboDay
        '
        Me.cboDay.Items.AddRange(New Object() {"Left", "Center", "Right"})
        Me.cboDay.Location = New System.Drawing.Point(8, 8)
        Me.cboDay.Name = "cboDay"
        Me.cboDay.Size = New System.Drawing.Size(70, 21)
        Me.cboDay.TabIndex = 2
        Me.ToolTip1.SetToolTip(Me.cboDay, "Day of the week icon position")
        '
        'cboDate
        '
        Me.cboDate.Items.AddRange(New Object() {"Left", "Center", "Right"})
        Me.cboDate.Location = New System.Drawing.Point(8, 72)
        Me.cboDate.Name = "cboDate"
        Me.cboDate.Size = New System.Drawing.Size(70, 21)
        Me.cboDate.TabIndex = 1
        Me.ToolTip1.SetToolTip(Me.cboDate, "Date of the month icon position")
        '
        'cboMonth
        '
        Me.cboMonth.Items.AddRange(New Object() {"Left", "Center", "Right"})
        Me.cboMonth.Location = New System.Drawing.Point(8, 40)
        Me.cboMonth.Name = "cboMonth"
        Me.cboMonth.Size = New System.Drawing.Size(70, 21)
        Me.cboMonth.TabIndex = 0
        Me.ToolTip1.SetToolTip(Me.cboMonth, "Month icon position")
        '
        'MainMenu1
        '
        Me.MainMenu1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem1, Me.MenuItem26, Me.MenuItem28, Me.mnuSecurity, Me.MenuItem4})
        '
        'MenuItem1
        '
        Me.MenuItem1.Index = 0
        Me.MenuItem1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem19, Me.MenuItem20, Me.MenuItem24, Me.MenuItem25, Me.MenuItem2})
        Me.MenuItem1.Text = "&File"
        '
        'MenuItem19
        '
        Me.MenuItem19.Index = 0
        Me.MenuItem19.Text = "Calendar"
        '
        'MenuItem20
        '
        Me.MenuItem20.Index = 1
        Me.MenuItem20.Text = "-"
        '
        'MenuItem24
        '
        Me.MenuItem24.Index = 2
        Me.MenuItem24.Text = "Timers Status"
        '
        'MenuItem25
        '
        Me.MenuItem25.Index = 3
        Me.MenuItem25.Text = "-"
        '
        'MenuItem2
        '
        Me.MenuItem2.Index = 4
        Me.MenuItem2.Text = "&Exit"
        '
        'MenuItem26
        '
        Me.MenuItem26.Index = 1
        Me.MenuItem26.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem27})
        Me.MenuItem26.Text = "Utilities"
        '
        'MenuItem27
        '
        Me.MenuItem27.Index = 0
        Me.MenuItem27.Text = "Fix Tooltips Behind Taskbar"
        '
        'MenuItem28
        '
        Me.MenuItem28.Index = 2
        Me.MenuItem28.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem29})
        Me.MenuItem28.Text = "Options"
        '
        'MenuItem29
        '
        Me.MenuItem29.Index = 0
        Me.MenuItem29.Text = "Use Turbo Browser instead of File Explorer"
        '
        'mnuSecurity
        '
        Me.mnuSecurity.Index = 3
        Me.mnuSecurity.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mnuSetPassword})
        Me.mnuSecurity.Text = "Security"
        '
        'mnuSetPassword
        '
        Me.mnuSetPassword.Index = 0
        Me.mnuSetPassword.Text = "Set Password"
        '
        'MenuItem4
        '
        Me.MenuItem4.Index = 4
        Me.MenuItem4.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem8, Me.MenuItem12, Me.MenuItem9, Me.MenuItem10, Me.MenuItem11, Me.MenuItem5})
        Me.MenuItem4.Text = "&Help"
        '
        'MenuItem8
        '
        Me.MenuItem8.Index = 0
        Me.MenuItem8.Text = "&Contents"
        '
        'MenuItem12
        '
        Me.MenuItem12.Index = 1
        Me.MenuItem12.Text = "-"
        '
        'MenuItem9
        '
        Me.MenuItem9.Index = 2
        Me.MenuItem9.Text = "&Purchase"
        '
        'MenuItem10
        '
        Me.MenuItem10.Index = 3
        Me.MenuItem10.Text = "&Register"
        '
        'MenuItem11
        '
        Me.MenuItem11.Index = 4
        Me.MenuItem11.Text = "-"
        '
        'MenuItem5
        '
        Me.MenuItem5.Index = 5
        Me.MenuItem5.Text = "&About Icon Tray"
        '
        'nfiDateOfMonth
        '
        Me.nfiDateOfMonth.ContextMenu = Me.ctmPopUp
        Me.nfiDateOfMonth.Icon = CType(resources.GetObject("nfiDateOfMonth.Icon"), System.Drawing.Icon)
        Me.nfiDateOfMonth.Text = "Date of the month"
        '
        'ctmPopUp
        '
        Me.ctmPopUp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItem21, Me.MenuItem22, Me.MenuItem13, Me.MenuItem17, Me.MenuItem14, Me.MenuItem23, Me.MenuItem15, Me.MenuItem16, Me.MenuItem18, Me.MenuItem6, Me.MenuItem7, Me.MenuItem3})
        '
        'MenuItem21
        '
        Me.MenuItem21.Index = 0
        Me.MenuItem21.Text = "Main Menu"
        '
        'MenuItem22
        '
        Me.MenuItem22.Index = 1
        Me.MenuItem22.Text = "-"
        '
        'MenuItem13
        '
        Me.MenuItem13.Index = 2
        Me.MenuItem13.Text = "Calendar"
        '
        'MenuItem17
        '
        Me.MenuItem17.Index = 3
        Me.MenuItem17.Text = "-"
        '
        'MenuItem14
        '
        Me.MenuItem14.Index = 4
        Me.MenuItem14.Text = "&Contents"
        '
        'MenuItem23
        '
        Me.MenuItem23.Index = 5
        Me.MenuItem23.Text = "-"
        '
        'MenuItem15
        '
        Me.MenuItem15.Index = 6
        Me.MenuItem15.Text = "&Purchase"
        '
        'MenuItem16
        '
        Me.MenuItem16.Index = 7
        Me.MenuItem16.Text = "&Register"
        '
        'MenuItem18
        '
        Me.MenuItem18.Index = 8
        Me.MenuItem18.Text = "-"
        '
        'MenuItem6
        '
        Me.MenuItem6.Index = 9
        Me.MenuItem6.Text = "&About Icon Tray"
        '
        'MenuItem7
        '
        Me.MenuItem7.Index = 10
        Me.MenuItem7.Text = "-"
        '
        'MenuItem3
        '
        Me.MenuItem3.Index = 11
        Me.MenuItem3.Text = "E&xit"
        '
        'nfiDayOfWeek
        '
        Me.nfiDayOfWeek.Icon = CType(resources.GetObject("nfiDayOfWeek.Icon"), System.Drawing.Icon)
        Me.nfiDayOfWeek.Text = "Day of the week"
        '
        'nfiMonth
        '
        Me.nfiMonth.ContextMenu = Me.ctmPopUp
        Me.nfiMonth.Icon = CType(resources.GetObject("nfiMonth.Icon"), System.Drawing.Icon)
        Me.nfiMonth.Text = "Month"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Multiselect = True
        '
        'btnRemoveImages
        '
        Me.btnRemoveImages.Location = New System.Drawing.Point(460, 407)
        Me.btnRemoveImages.Name = "btnRemoveImages"
        Me.btnRemoveImages.Size = New System.Drawing.Size(123, 23)
        Me.btnRemoveImages.TabIndex = 23
        Me.btnRemoveImages.Text = "Remove Wallpaper"
        Me.ToolTip1.SetToolTip(Me.btnRemoveImages, "Remove selected wallpaper(s)")
        '
        'btnClearWallpapersList
        '
        Me.btnClearWallpapersList.Location = New System.Drawing.Point(358, 407)
        Me.btnClearWallpapersList.Name = "btnClearWallpapersList"
        Me.btnClearWallpapersList.Size = New System.Drawing.Size(88, 23)
        Me.btnClearWallpapersList.TabIndex = 22
        Me.btnClearWallpapersList.Text = "Clear WP List"
        Me.ToolTip1.SetToolTip(Me.btnClearWallpapersList, "Clear selected wallappers list")
        '
        'nfiExplorer
        '
        Me.nfiExplorer.Icon = CType(resources.GetObject("nfiExplorer.Icon"), System.Drawing.Icon)
        Me.nfiExplorer.Text = "Windows Explorer"
        Me.nfiExplorer.Visible = True
        '
        'nfiDOS
        '
        Me.nfiDOS.Icon = CType(resources.GetObject("nfiDOS.Icon"), System.Drawing.Icon)
        Me.nfiDOS.Text = "DOS"
        Me.nfiDOS.Visible = True
        '
        'btnSelectImages
        '
        Me.btnSelectImages.Location = New System.Drawing.Point(597, 407)
        Me.btnSelectImages.Name = "btnSelectImages"
        Me.btnSelectImages.Size = New System.Drawing.Size(104, 23)
        Me.btnSelectImages.TabIndex = 17
        Me.btnSelectImages.Text = "Add Wallpaper(s)"
        Me.ToolTip1.SetToolTip(Me.btnSelectImages, "Add selected wallpaper(s)")
        '
        'lblDesktopWallPapers
        '
        Me.lblDesktopWallPapers.Location = New System.Drawing.Point(270, 156)
        Me.lblDesktopWallPapers.Name = "lblDesktopWallPapers"
        Me.lblDesktopWallPapers.Size = New System.Drawing.Size(350, 21)
        Me.lblDesktopWallPapers.TabIndex = 19
        Me.lblDesktopWallPapers.Text = "Automatic Desktop Wallpapers"
        Me.lblDesktopWallPapers.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ProgressBar1.Location = New System.Drawing.Point(0, 0)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(715, 23)
        Me.ProgressBar1.TabIndex = 18
        Me.ProgressBar1.Visible = False
        '
        'btnFonts
        '
        Me.btnFonts.Location = New System.Drawing.Point(200, 58)
        Me.btnFonts.Name = "btnFonts"
        Me.btnFonts.Size = New System.Drawing.Size(40, 23)
        Me.btnFonts.TabIndex = 26
        Me.btnFonts.Text = "Fonts"
        Me.ToolTip1.SetToolTip(Me.btnFonts, "Set wallpaper list font")
        '
        'lblForeColor
        '
        Me.lblForeColor.BackColor = System.Drawing.Color.FromArgb(CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(192, Byte), Integer))
        Me.lblForeColor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblForeColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblForeColor.ForeColor = System.Drawing.Color.White
        Me.lblForeColor.Location = New System.Drawing.Point(192, 112)
        Me.lblForeColor.Name = "lblForeColor"
        Me.lblForeColor.Size = New System.Drawing.Size(60, 23)
        Me.lblForeColor.TabIndex = 25
        Me.lblForeColor.Text = "ForeColor"
        Me.lblForeColor.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.lblForeColor, "Select wallpaper list foreground color")
        '
        'lblBackColor
        '
        Me.lblBackColor.BackColor = System.Drawing.Color.White
        Me.lblBackColor.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.lblBackColor.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lblBackColor.Location = New System.Drawing.Point(192, 84)
        Me.lblBackColor.Name = "lblBackColor"
        Me.lblBackColor.Size = New System.Drawing.Size(60, 23)
        Me.lblBackColor.TabIndex = 24
        Me.lblBackColor.Text = "BackColor"
        Me.lblBackColor.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.ToolTip1.SetToolTip(Me.lblBackColor, "Select wallpaper list background color")
        '
        'btnSelectFolder
        '
        Me.btnSelectFolder.Location = New System.Drawing.Point(270, 407)
        Me.btnSelectFolder.Name = "btnSelectFolder"
        Me.btnSelectFolder.Size = New System.Drawing.Size(74, 23)
        Me.btnSelectFolder.TabIndex = 34
        Me.btnSelectFolder.Text = "Add Folder"
        Me.ToolTip1.SetToolTip(Me.btnSelectFolder, "Add images from entire folder")
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(270, 121)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(88, 23)
        Me.Button1.TabIndex = 44
        Me.Button1.Text = "Add Category"
        Me.ToolTip1.SetToolTip(Me.Button1, "Add a new category")
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(418, 121)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(112, 23)
        Me.Button2.TabIndex = 45
        Me.Button2.Text = "Remove Category"
        Me.ToolTip1.SetToolTip(Me.Button2, "Remove selected category")
        '
        'btnClearCategories
        '
        Me.btnClearCategories.Location = New System.Drawing.Point(590, 121)
        Me.btnClearCategories.Name = "btnClearCategories"
        Me.btnClearCategories.Size = New System.Drawing.Size(112, 23)
        Me.btnClearCategories.TabIndex = 46
        Me.btnClearCategories.Text = "Clear Category List"
        Me.ToolTip1.SetToolTip(Me.btnClearCategories, "Clear selected category list")
        '
        'btnSetWallPaper
        '
        Me.btnSetWallPaper.Location = New System.Drawing.Point(8, 207)
        Me.btnSetWallPaper.Name = "btnSetWallPaper"
        Me.btnSetWallPaper.Size = New System.Drawing.Size(88, 23)
        Me.btnSetWallPaper.TabIndex = 28
        Me.btnSetWallPaper.Text = "Set Wallpaper"
        Me.ToolTip1.SetToolTip(Me.btnSetWallPaper, "Set selected wallpaper")
        '
        'lstWallPapers
        '
        Me.lstWallPapers.Location = New System.Drawing.Point(270, 180)
        Me.lstWallPapers.Name = "lstWallPapers"
        Me.lstWallPapers.Size = New System.Drawing.Size(432, 199)
        Me.lstWallPapers.Sorted = True
        Me.lstWallPapers.TabIndex = 33
        Me.ToolTip1.SetToolTip(Me.lstWallPapers, "Current Automatic Wallpaper List")
        '
        'chkAllowMultiplePreviewImages
        '
        Me.chkAllowMultiplePreviewImages.Location = New System.Drawing.Point(4, 58)
        Me.chkAllowMultiplePreviewImages.Name = "chkAllowMultiplePreviewImages"
        Me.chkAllowMultiplePreviewImages.Size = New System.Drawing.Size(176, 24)
        Me.chkAllowMultiplePreviewImages.TabIndex = 39
        Me.chkAllowMultiplePreviewImages.Text = "Allow Multiple Preview Images"
        Me.ToolTip1.SetToolTip(Me.chkAllowMultiplePreviewImages, "Allow multiple preview images")
        '
        'lstCategories
        '
        Me.lstCategories.Location = New System.Drawing.Point(270, 46)
        Me.lstCategories.Name = "lstCategories"
        Me.lstCategories.Size = New System.Drawing.Size(432, 69)
        Me.lstCategories.Sorted = True
        Me.lstCategories.TabIndex = 42
        Me.ToolTip1.SetToolTip(Me.lstCategories, "Wallpaper categories")
        '
        'chkAllowDuplicateWallpapers
        '
        Me.chkAllowDuplicateWallpapers.Location = New System.Drawing.Point(5, 260)
        Me.chkAllowDuplicateWallpapers.Name = "chkAllowDuplicateWallpapers"
        Me.chkAllowDuplicateWallpapers.Size = New System.Drawing.Size(160, 24)
        Me.chkAllowDuplicateWallpapers.TabIndex = 47
        Me.chkAllowDuplicateWallpapers.Text = "Allow Duplicate Wallapers"
        Me.ToolTip1.SetToolTip(Me.chkAllowDuplicateWallpapers, "Allow duplicate wallpapers on list")
        '
        'btnSlideShow
        '
        Me.btnSlideShow.Location = New System.Drawing.Point(627, 154)
        Me.btnSlideShow.Name = "btnSlideShow"
        Me.btnSlideShow.Size = New System.Drawing.Size(75, 23)
        Me.btnSlideShow.TabIndex = 51
        Me.btnSlideShow.Text = "Slide Show"
        Me.ToolTip1.SetToolTip(Me.btnSlideShow, "Start slideshow")
        '
        'cboSlideShowInterval
        '
        Me.cboSlideShowInterval.Items.AddRange(New Object() {"3", "5", "10", "15", "20", "25", "30", "60", "300", "3600"})
        Me.cboSlideShowInterval.Location = New System.Drawing.Point(192, 152)
        Me.cboSlideShowInterval.Name = "cboSlideShowInterval"
        Me.cboSlideShowInterval.Size = New System.Drawing.Size(62, 21)
        Me.cboSlideShowInterval.TabIndex = 52
        Me.cboSlideShowInterval.Text = "3"
        Me.ToolTip1.SetToolTip(Me.cboSlideShowInterval, "Number of seconds between slide show")
        '
        'cboWallpaperInterval
        '
        Me.cboWallpaperInterval.Location = New System.Drawing.Point(104, 207)
        Me.cboWallpaperInterval.Name = "cboWallpaperInterval"
        Me.cboWallpaperInterval.Size = New System.Drawing.Size(150, 21)
        Me.cboWallpaperInterval.TabIndex = 30
        Me.ToolTip1.SetToolTip(Me.cboWallpaperInterval, "Desktop wallpapers  interval")
        '
        'cboTrayIconColors
        '
        Me.cboTrayIconColors.FormattingEnabled = True
        Me.cboTrayIconColors.Location = New System.Drawing.Point(135, 179)
        Me.cboTrayIconColors.Name = "cboTrayIconColors"
        Me.cboTrayIconColors.Size = New System.Drawing.Size(119, 21)
        Me.cboTrayIconColors.TabIndex = 49
        Me.ToolTip1.SetToolTip(Me.cboTrayIconColors, "Available color themes")
        '
        'cboPCType
        '
        Me.cboPCType.FormattingEnabled = True
        Me.cboPCType.Items.AddRange(New Object() {"Workstation", "Server"})
        Me.cboPCType.Location = New System.Drawing.Point(174, 32)
        Me.cboPCType.Name = "cboPCType"
        Me.cboPCType.Size = New System.Drawing.Size(90, 21)
        Me.cboPCType.TabIndex = 54
        Me.ToolTip1.SetToolTip(Me.cboPCType, "Select computer type")
        '
        'cboResizeMode
        '
        Me.cboResizeMode.Location = New System.Drawing.Point(4, 31)
        Me.cboResizeMode.Name = "cboResizeMode"
        Me.cboResizeMode.Size = New System.Drawing.Size(239, 21)
        Me.cboResizeMode.TabIndex = 42
        Me.ToolTip1.SetToolTip(Me.cboResizeMode, "Image Resize Mode")
        '
        'btnDeleteFile
        '
        Me.btnDeleteFile.Location = New System.Drawing.Point(627, 383)
        Me.btnDeleteFile.Name = "btnDeleteFile"
        Me.btnDeleteFile.Size = New System.Drawing.Size(74, 23)
        Me.btnDeleteFile.TabIndex = 56
        Me.btnDeleteFile.Text = "Delete File"
        Me.ToolTip1.SetToolTip(Me.btnDeleteFile, "Delete file from hard drive")
        '
        'chkPasswordRequired
        '
        Me.chkPasswordRequired.Location = New System.Drawing.Point(5, 236)
        Me.chkPasswordRequired.Name = "chkPasswordRequired"
        Me.chkPasswordRequired.Size = New System.Drawing.Size(256, 24)
        Me.chkPasswordRequired.TabIndex = 57
        Me.chkPasswordRequired.Text = "Password Required to Access Accounts Info"
        Me.ToolTip1.SetToolTip(Me.chkPasswordRequired, "Required password to access account info")
        '
        'Button3
        '
        Me.Button3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button3.ForeColor = System.Drawing.Color.Maroon
        Me.Button3.Location = New System.Drawing.Point(5, 397)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(259, 33)
        Me.Button3.TabIndex = 59
        Me.Button3.Text = "Task Bar && Icon Tray Management"
        Me.ToolTip1.SetToolTip(Me.Button3, "Add images from entire folder")
        '
        'lblWallpaperCategories
        '
        Me.lblWallpaperCategories.Location = New System.Drawing.Point(270, 26)
        Me.lblWallpaperCategories.Name = "lblWallpaperCategories"
        Me.lblWallpaperCategories.Size = New System.Drawing.Size(432, 16)
        Me.lblWallpaperCategories.TabIndex = 43
        Me.lblWallpaperCategories.Text = "Desktop Wallpaper Categories"
        Me.lblWallpaperCategories.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Panel2
        '
        Me.Panel2.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.Panel2.Controls.Add(Me.Label2)
        Me.Panel2.Controls.Add(Me.cboResizeMode)
        Me.Panel2.Controls.Add(Me.chkAllowMultiplePreviewImages)
        Me.Panel2.Location = New System.Drawing.Point(5, 284)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(256, 96)
        Me.Panel2.TabIndex = 48
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(4, 12)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(240, 16)
        Me.Label2.TabIndex = 43
        Me.Label2.Text = "Image Resize Mode:"
        '
        'lblTrayICOColors
        '
        Me.lblTrayICOColors.Location = New System.Drawing.Point(8, 178)
        Me.lblTrayICOColors.Name = "lblTrayICOColors"
        Me.lblTrayICOColors.Size = New System.Drawing.Size(127, SPI_SETDESKWALLPAPER)
        Me.lblTrayICOColors.TabIndex = 50
        Me.lblTrayICOColors.Text = "Tray Icon Color Themes:"
        Me.lblTrayICOColors.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'lblSlideShowInterval
        '
        Me.lblSlideShowInterval.Location = New System.Drawing.Point(59, 149)
        Me.lblSlideShowInterval.Name = "lblSlideShowInterval"
        Me.lblSlideShowInterval.Size = New System.Drawing.Size(127, SPI_SETDESKWALLPAPER)
        Me.lblSlideShowInterval.TabIndex = 53
        Me.lblSlideShowInterval.Text = "Slide Show Interval:"
        Me.lblSlideShowInterval.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'aTimerDateTime
        '
        Me.aTimerDateTime.Enabled = True
        Me.aTimerDateTime.Interval = 60000
        '
        'lblImageProperties
        '
        Me.lblImageProperties.Location = New System.Drawing.Point(270, 380)
        Me.lblImageProperties.Name = "lblImageProperties"
        Me.lblImageProperties.Size = New System.Drawing.Size(350, 21)
        Me.lblImageProperties.TabIndex = 55
        Me.lblImageProperties.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Font = New System.Drawing.Font("Arial", 3.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 441)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(715, 22)
        Me.StatusStrip1.TabIndex = 58
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Font = New System.Drawing.Font("Arial", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(0, 17)
        Me.ToolStripStatusLabel1.Visible = False
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(715, 463)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.chkPasswordRequired)
        Me.Controls.Add(Me.btnDeleteFile)
        Me.Controls.Add(Me.lblImageProperties)
        Me.Controls.Add(Me.cboPCType)
        Me.Controls.Add(Me.lblSlideShowInterval)
        Me.Controls.Add(Me.cboSlideShowInterval)
        Me.Controls.Add(Me.btnSlideShow)
        Me.Controls.Add(Me.lblTrayICOColors)
        Me.Controls.Add(Me.cboTrayIconColors)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.chkAllowDuplicateWallpapers)
        Me.Controls.Add(Me.btnClearCategories)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.lblWallpaperCategories)
        Me.Controls.Add(Me.lstCategories)
        Me.Controls.Add(Me.btnSelectFolder)
        Me.Controls.Add(Me.lstWallPapers)
        Me.Controls.Add(Me.cboWallpaperInterval)
        Me.Controls.Add(Me.btnSetWallPaper)
        Me.Controls.Add(Me.btnFonts)
        Me.Controls.Add(Me.lblForeColor)
        Me.Controls.Add(Me.lblBackColor)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.btnRemoveImages)
        Me.Controls.Add(Me.btnClearWallpapersList)
        Me.Controls.Add(Me.btnSelectImages)
        Me.Controls.Add(Me.lblDesktopWallPapers)
        Me.Controls.Add(Me.ProgressBar1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Fixed3D
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.Menu = Me.MainMenu1
        Me.Name = "Form1"
        Me.Panel1.ResumeLayout(False)
        Me.Panel2.ResumeLayout(False)
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

End Class
