Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Drawing.Printing
Imports Telerik.Reporting
Imports Telerik.Reporting.Drawing

''' <summary>
''' Lists products from a SQL Server query, grouped by category and then subcategory.
''' InitializeComponent links a SqlConnection to a select command, the command to a SqlDataAdapter,
''' and the adapter in as the report's DataSource. Each category prints a silver bold band, and each
''' subcategory prints an italic band followed by column labels. Each product then prints one detail
''' row whose columns line up under those labels.
''' </summary>
<Description("A report sample which illustrates how to use group headers and footers.")> _
Public Class GroupReport
    Inherits Telerik.Reporting.Report

    ''' <summary>
    ''' Sections are 19 cm wide: the 21 cm A4 width minus the 1 cm left and right margins.
    ''' </summary>
    Private detail As Telerik.Reporting.DetailSection
    ''' <summary>
    ''' Its resource command text must return every DataField the text boxes bind to.
    ''' </summary>
    Private sqlSelectCommand1 As System.Data.SqlClient.SqlCommand
    ''' <summary>
    ''' Renames the default "Table" result to ProductCategory and maps ten columns to their own
    ''' names.
    ''' </summary>
    Private adapter As System.Data.SqlClient.SqlDataAdapter
    ''' <summary>
    ''' Its connection string is set in InitializeComponent and then again in New, and the value set
    ''' in New is the one used.
    ''' </summary>
    Private conn As System.Data.SqlClient.SqlConnection
    ''' <summary>
    ''' The detail columns start at 2.2, 11.8, 14.79 and 16.99 cm, matching the labels at 2.2, 11.8,
    ''' 14.8 and 17.0 cm. For example, the name column ends at 2.2 + 9.6 = 11.8 cm, where the
    ''' product number column starts.
    ''' </summary>
    Private txtName As Telerik.Reporting.TextBox
    Private txtColor As Telerik.Reporting.TextBox
    Private txtProductNumber As Telerik.Reporting.TextBox
    ''' <summary>
    ''' Shown as currency with two decimals in the current culture.
    ''' </summary>
    Private txtListPrice As Telerik.Reporting.TextBox
    Private ghCategory As Telerik.Reporting.GroupHeaderSection
    ''' <summary>
    ''' Both footers are hidden and zero height, so nothing prints after a group.
    ''' </summary>
    Private gfCategory As Telerik.Reporting.GroupFooterSection
    ''' <summary>
    ''' Same box as txtCategory (0.2 cm inset, 18.6 cm wide, ending 0.2 cm before the 19 cm edge),
    ''' but its 1 cm left padding indents the text.
    ''' </summary>
    Private txtSubCategory As Telerik.Reporting.TextBox
    Private txtCategory As Telerik.Reporting.TextBox
    ''' <summary>
    ''' 1.4 cm tall: the 0.8 cm subcategory band, then the 0.6 cm label row aligned with the
    ''' detail columns.
    ''' </summary>
    Private ghSubCategory As Telerik.Reporting.GroupHeaderSection
    Private gfSubCategory As Telerik.Reporting.GroupFooterSection
    ''' <summary>
    ''' The labels are fixed text with no DataField, placed at y = 0.8 cm, below the subcategory
    ''' band.
    ''' </summary>
    Private txtListPriceLabel As Telerik.Reporting.TextBox
    Private txtProductNumberLabel As Telerik.Reporting.TextBox
    Private txtColorLabel As Telerik.Reporting.TextBox
    Private txtNameLabel As Telerik.Reporting.TextBox
    ''' <summary>
    ''' Added to Groups before groupSubCategory, so categories are the outer level.
    ''' </summary>
    Private groupCategory As Telerik.Reporting.Group
    Private groupSubCategory As Telerik.Reporting.Group

    ''' <summary>
    ''' Required designer variable.
    ''' </summary>
    Private components As System.ComponentModel.Container = Nothing

    Public Sub New()
        Me.InitializeComponent()
        ' Must run after InitializeComponent, which creates conn; before that call conn is
        ' Nothing.
        Me.conn.ConnectionString = "Server=(local)\SQLEXPRESS;Integrated Security=true;Database=AdventureWorksT"
    End Sub

    ''' <summary>
    ''' Clean up any resources being used.
    ''' </summary>
    ''' <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
    Protected Overrides Sub Dispose(disposing As Boolean)
        ' Disposes components only when disposing is true; the base Dispose runs in both cases.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' Required method for telerik Reporting designer support - do not modify
    ''' the contents of this method with the code editor.
    ''' </summary>
    Private Sub InitializeComponent()
        Dim resources As New System.ComponentModel.ComponentResourceManager(GetType(GroupReport))
        Me.detail = New Telerik.Reporting.DetailSection()
        Me.txtName = New Telerik.Reporting.TextBox()
        Me.txtColor = New Telerik.Reporting.TextBox()
        Me.txtProductNumber = New Telerik.Reporting.TextBox()
        Me.txtListPrice = New Telerik.Reporting.TextBox()
        Me.sqlSelectCommand1 = New System.Data.SqlClient.SqlCommand()
        Me.conn = New System.Data.SqlClient.SqlConnection()
        Me.adapter = New System.Data.SqlClient.SqlDataAdapter()
        Me.ghCategory = New Telerik.Reporting.GroupHeaderSection()
        Me.txtCategory = New Telerik.Reporting.TextBox()
        Me.gfCategory = New Telerik.Reporting.GroupFooterSection()
        Me.txtSubCategory = New Telerik.Reporting.TextBox()
        Me.ghSubCategory = New Telerik.Reporting.GroupHeaderSection()
        Me.txtListPriceLabel = New Telerik.Reporting.TextBox()
        Me.txtProductNumberLabel = New Telerik.Reporting.TextBox()
        Me.txtColorLabel = New Telerik.Reporting.TextBox()
        Me.txtNameLabel = New Telerik.Reporting.TextBox()
        Me.gfSubCategory = New Telerik.Reporting.GroupFooterSection()
        Me.groupCategory = New Telerik.Reporting.Group()
        Me.groupSubCategory = New Telerik.Reporting.Group()
        '
        'detail
        '
        Me.detail.Items.AddRange(New Telerik.Reporting.ReportItemBase() {Me.txtName, Me.txtColor, Me.txtProductNumber, Me.txtListPrice})
        Me.detail.Name = "detail"
        Me.detail.Size = New Telerik.Reporting.Drawing.SizeU(New Telerik.Reporting.Drawing.Unit(19.0R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0.60000002384185791R, Telerik.Reporting.Drawing.UnitType.Cm))
        '
        'txtName
        '
        Me.txtName.DataField = "ProductName"
        Me.txtName.Location = New Telerik.Reporting.Drawing.PointU(New Telerik.Reporting.Drawing.Unit(2.2000000476837158R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.txtName.Name = "txtName"
        Me.txtName.Size = New Telerik.Reporting.Drawing.SizeU(New Telerik.Reporting.Drawing.Unit(9.6000003814697266R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0.60000002384185791R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.txtName.Style.BorderColor.Bottom = System.Drawing.Color.Black
        Me.txtName.Style.BorderStyle.Bottom = Telerik.Reporting.Drawing.LineType.Solid
        Me.txtName.Style.BorderWidth.Bottom = New Telerik.Reporting.Drawing.Unit(1.0R, Telerik.Reporting.Drawing.UnitType.Pixel)
        Me.txtName.Style.Font.Size = New Telerik.Reporting.Drawing.Unit(10.0R, Telerik.Reporting.Drawing.UnitType.Point)
        Me.txtName.Style.Font.Style = System.Drawing.FontStyle.Regular
        Me.txtName.Style.TextAlign = Telerik.Reporting.Drawing.HorizontalAlign.Left
        Me.txtName.Style.VerticalAlign = Telerik.Reporting.Drawing.VerticalAlign.Middle
        Me.txtName.Text = "Name"
        '
        'txtColor
        '
        Me.txtColor.DataField = "Color"
        Me.txtColor.Location = New Telerik.Reporting.Drawing.PointU(New Telerik.Reporting.Drawing.Unit(14.792590141296387R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.txtColor.Name = "txtColor"
        Me.txtColor.Size = New Telerik.Reporting.Drawing.SizeU(New Telerik.Reporting.Drawing.Unit(2.2000000476837158R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0.60000002384185791R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.txtColor.Style.BorderColor.Bottom = System.Drawing.Color.Black
        Me.txtColor.Style.BorderStyle.Bottom = Telerik.Reporting.Drawing.LineType.Solid
        Me.txtColor.Style.BorderWidth.Bottom = New Telerik.Reporting.Drawing.Unit(1.0R, Telerik.Reporting.Drawing.UnitType.Pixel)
        Me.txtColor.Style.Font.Size = New Telerik.Reporting.Drawing.Unit(10.0R, Telerik.Reporting.Drawing.UnitType.Point)
        Me.txtColor.Style.Font.Style = System.Drawing.FontStyle.Regular
        Me.txtColor.Style.TextAlign = Telerik.Reporting.Drawing.HorizontalAlign.Left
        Me.txtColor.Style.VerticalAlign = Telerik.Reporting.Drawing.VerticalAlign.Middle
        Me.txtColor.Text = "Color"
        '
        'txtProductNumber
        '
        Me.txtProductNumber.DataField = "ProductNumber"
        Me.txtProductNumber.Location = New Telerik.Reporting.Drawing.PointU(New Telerik.Reporting.Drawing.Unit(11.803170204162598R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.txtProductNumber.Name = "txtProductNumber"
        Me.txtProductNumber.Size = New Telerik.Reporting.Drawing.SizeU(New Telerik.Reporting.Drawing.Unit(2.9957671165466309R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0.60000002384185791R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.txtProductNumber.Style.BorderColor.Bottom = System.Drawing.Color.Black
        Me.txtProductNumber.Style.BorderStyle.Bottom = Telerik.Reporting.Drawing.LineType.Solid
        Me.txtProductNumber.Style.BorderWidth.Bottom = New Telerik.Reporting.Drawing.Unit(1.0R, Telerik.Reporting.Drawing.UnitType.Pixel)
        Me.txtProductNumber.Style.Font.Size = New Telerik.Reporting.Drawing.Unit(10.0R, Telerik.Reporting.Drawing.UnitType.Point)
        Me.txtProductNumber.Style.Font.Style = System.Drawing.FontStyle.Regular
        Me.txtProductNumber.Style.TextAlign = Telerik.Reporting.Drawing.HorizontalAlign.Left
        Me.txtProductNumber.Style.VerticalAlign = Telerik.Reporting.Drawing.VerticalAlign.Middle
        Me.txtProductNumber.Text = "ProductNumber"
        '
        'txtListPrice
        '
        Me.txtListPrice.DataField = "ListPrice"
        Me.txtListPrice.Format = "{0:C2}"
        Me.txtListPrice.Location = New Telerik.Reporting.Drawing.PointU(New Telerik.Reporting.Drawing.Unit(16.988359451293945R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.txtListPrice.Name = "txtListPrice"
        Me.txtListPrice.Size = New Telerik.Reporting.Drawing.SizeU(New Telerik.Reporting.Drawing.Unit(1.7999980449676514R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0.60000002384185791R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.txtListPrice.Style.BorderColor.Bottom = System.Drawing.Color.Black
        Me.txtListPrice.Style.BorderStyle.Bottom = Telerik.Reporting.Drawing.LineType.Solid
        Me.txtListPrice.Style.BorderWidth.Bottom = New Telerik.Reporting.Drawing.Unit(1.0R, Telerik.Reporting.Drawing.UnitType.Pixel)
        Me.txtListPrice.Style.Font.Size = New Telerik.Reporting.Drawing.Unit(10.0R, Telerik.Reporting.Drawing.UnitType.Point)
        Me.txtListPrice.Style.Font.Style = System.Drawing.FontStyle.Regular
        Me.txtListPrice.Style.TextAlign = Telerik.Reporting.Drawing.HorizontalAlign.Right
        Me.txtListPrice.Style.VerticalAlign = Telerik.Reporting.Drawing.VerticalAlign.Middle
        Me.txtListPrice.Text = "ListPrice"
        '
        'sqlSelectCommand1
        '
        Me.sqlSelectCommand1.CommandText = resources.GetString("sqlSelectCommand1.CommandText")
        Me.sqlSelectCommand1.Connection = Me.conn
        '
        'conn
        '
        Me.conn.ConnectionString = "Server=(local)\SQLEXPRESS;Integrated Security=true;Database=AdventureWorksT"
        Me.conn.FireInfoMessageEventOnUserErrors = False
        '
        'adapter
        '
        Me.adapter.SelectCommand = Me.sqlSelectCommand1
        Me.adapter.TableMappings.AddRange(New System.Data.Common.DataTableMapping() {New System.Data.Common.DataTableMapping("Table", "ProductCategory", New System.Data.Common.DataColumnMapping() {New System.Data.Common.DataColumnMapping("ProductName", "ProductName"), New System.Data.Common.DataColumnMapping("ProductNumber", "ProductNumber"), New System.Data.Common.DataColumnMapping("Color", "Color"), New System.Data.Common.DataColumnMapping("StandardCost", "StandardCost"), New System.Data.Common.DataColumnMapping("Category", "Category"), New System.Data.Common.DataColumnMapping("ProductID", "ProductID"), New System.Data.Common.DataColumnMapping("SubCategory", "SubCategory"), New System.Data.Common.DataColumnMapping("ListPrice", "ListPrice"), New System.Data.Common.DataColumnMapping("Size", "Size"), New System.Data.Common.DataColumnMapping("UnitName", "UnitName")})})
        '
        'ghCategory
        '
        Me.ghCategory.Items.AddRange(New Telerik.Reporting.ReportItemBase() {Me.txtCategory})
        Me.ghCategory.Name = "ghCategory"
        Me.ghCategory.Size = New Telerik.Reporting.Drawing.SizeU(New Telerik.Reporting.Drawing.Unit(19.0R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0.800000011920929R, Telerik.Reporting.Drawing.UnitType.Cm))
        '
        'txtCategory
        '
        Me.txtCategory.DataField = "Category"
        Me.txtCategory.Location = New Telerik.Reporting.Drawing.PointU(New Telerik.Reporting.Drawing.Unit(0.20000000298023224R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.txtCategory.Name = "txtCategory"
        Me.txtCategory.Size = New Telerik.Reporting.Drawing.SizeU(New Telerik.Reporting.Drawing.Unit(18.600000381469727R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0.800000011920929R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.txtCategory.Style.BackgroundColor = System.Drawing.Color.Silver
        Me.txtCategory.Style.Font.Size = New Telerik.Reporting.Drawing.Unit(16.0R, Telerik.Reporting.Drawing.UnitType.Point)
        Me.txtCategory.Style.Font.Style = System.Drawing.FontStyle.Bold
        Me.txtCategory.Text = "Category"
        '
        'gfCategory
        '
        Me.gfCategory.Name = "gfCategory"
        Me.gfCategory.Size = New Telerik.Reporting.Drawing.SizeU(New Telerik.Reporting.Drawing.Unit(19.0R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.gfCategory.Visible = False
        '
        'txtSubCategory
        '
        Me.txtSubCategory.DataField = "SubCategory"
        Me.txtSubCategory.Location = New Telerik.Reporting.Drawing.PointU(New Telerik.Reporting.Drawing.Unit(0.20000000298023224R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.txtSubCategory.Name = "txtSubCategory"
        Me.txtSubCategory.Size = New Telerik.Reporting.Drawing.SizeU(New Telerik.Reporting.Drawing.Unit(18.600000381469727R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0.800000011920929R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.txtSubCategory.Style.BackgroundColor = System.Drawing.Color.Gainsboro
        Me.txtSubCategory.Style.Font.Size = New Telerik.Reporting.Drawing.Unit(14.0R, Telerik.Reporting.Drawing.UnitType.Point)
        Me.txtSubCategory.Style.Font.Style = System.Drawing.FontStyle.Italic
        Me.txtSubCategory.Style.Padding.Left = New Telerik.Reporting.Drawing.Unit(1.0R, Telerik.Reporting.Drawing.UnitType.Cm)
        Me.txtSubCategory.Text = "Subcategory"
        '
        'ghSubCategory
        '
        Me.ghSubCategory.Items.AddRange(New Telerik.Reporting.ReportItemBase() {Me.txtSubCategory, Me.txtListPriceLabel, Me.txtProductNumberLabel, Me.txtColorLabel, Me.txtNameLabel})
        Me.ghSubCategory.Name = "ghSubCategory"
        Me.ghSubCategory.Size = New Telerik.Reporting.Drawing.SizeU(New Telerik.Reporting.Drawing.Unit(19.0R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(1.3999999761581421R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.ghSubCategory.Style.TextAlign = Telerik.Reporting.Drawing.HorizontalAlign.Left
        '
        'txtListPriceLabel
        '
        Me.txtListPriceLabel.Location = New Telerik.Reporting.Drawing.PointU(New Telerik.Reporting.Drawing.Unit(17.0R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0.800000011920929R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.txtListPriceLabel.Name = "txtListPriceLabel"
        Me.txtListPriceLabel.Size = New Telerik.Reporting.Drawing.SizeU(New Telerik.Reporting.Drawing.Unit(1.7999980449676514R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0.60000002384185791R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.txtListPriceLabel.Style.BorderColor.Bottom = System.Drawing.Color.Black
        Me.txtListPriceLabel.Style.BorderStyle.Bottom = Telerik.Reporting.Drawing.LineType.Solid
        Me.txtListPriceLabel.Style.BorderWidth.Bottom = New Telerik.Reporting.Drawing.Unit(1.0R, Telerik.Reporting.Drawing.UnitType.Pixel)
        Me.txtListPriceLabel.Style.Font.Size = New Telerik.Reporting.Drawing.Unit(10.0R, Telerik.Reporting.Drawing.UnitType.Point)
        Me.txtListPriceLabel.Style.Font.Style = System.Drawing.FontStyle.Bold
        Me.txtListPriceLabel.Style.TextAlign = Telerik.Reporting.Drawing.HorizontalAlign.Right
        Me.txtListPriceLabel.Style.VerticalAlign = Telerik.Reporting.Drawing.VerticalAlign.Middle
        Me.txtListPriceLabel.Text = "ListPrice"
        '
        'txtProductNumberLabel
        '
        Me.txtProductNumberLabel.Location = New Telerik.Reporting.Drawing.PointU(New Telerik.Reporting.Drawing.Unit(11.800000190734863R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0.800000011920929R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.txtProductNumberLabel.Name = "txtProductNumberLabel"
        Me.txtProductNumberLabel.Size = New Telerik.Reporting.Drawing.SizeU(New Telerik.Reporting.Drawing.Unit(3.0R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0.60000002384185791R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.txtProductNumberLabel.Style.BorderColor.Bottom = System.Drawing.Color.Black
        Me.txtProductNumberLabel.Style.BorderStyle.Bottom = Telerik.Reporting.Drawing.LineType.Solid
        Me.txtProductNumberLabel.Style.BorderWidth.Bottom = New Telerik.Reporting.Drawing.Unit(1.0R, Telerik.Reporting.Drawing.UnitType.Pixel)
        Me.txtProductNumberLabel.Style.Font.Size = New Telerik.Reporting.Drawing.Unit(10.0R, Telerik.Reporting.Drawing.UnitType.Point)
        Me.txtProductNumberLabel.Style.Font.Style = System.Drawing.FontStyle.Bold
        Me.txtProductNumberLabel.Style.TextAlign = Telerik.Reporting.Drawing.HorizontalAlign.Left
        Me.txtProductNumberLabel.Style.VerticalAlign = Telerik.Reporting.Drawing.VerticalAlign.Middle
        Me.txtProductNumberLabel.Text = "Product No."
        '
        'txtColorLabel
        '
        Me.txtColorLabel.Location = New Telerik.Reporting.Drawing.PointU(New Telerik.Reporting.Drawing.Unit(14.800000190734863R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0.800000011920929R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.txtColorLabel.Name = "txtColorLabel"
        Me.txtColorLabel.Size = New Telerik.Reporting.Drawing.SizeU(New Telerik.Reporting.Drawing.Unit(2.2000000476837158R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0.60000002384185791R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.txtColorLabel.Style.BorderColor.Bottom = System.Drawing.Color.Black
        Me.txtColorLabel.Style.BorderStyle.Bottom = Telerik.Reporting.Drawing.LineType.Solid
        Me.txtColorLabel.Style.BorderWidth.Bottom = New Telerik.Reporting.Drawing.Unit(1.0R, Telerik.Reporting.Drawing.UnitType.Pixel)
        Me.txtColorLabel.Style.Font.Size = New Telerik.Reporting.Drawing.Unit(10.0R, Telerik.Reporting.Drawing.UnitType.Point)
        Me.txtColorLabel.Style.Font.Style = System.Drawing.FontStyle.Bold
        Me.txtColorLabel.Style.TextAlign = Telerik.Reporting.Drawing.HorizontalAlign.Left
        Me.txtColorLabel.Style.VerticalAlign = Telerik.Reporting.Drawing.VerticalAlign.Middle
        Me.txtColorLabel.Text = "Color"
        '
        'txtNameLabel
        '
        Me.txtNameLabel.Location = New Telerik.Reporting.Drawing.PointU(New Telerik.Reporting.Drawing.Unit(2.2000000476837158R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0.800000011920929R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.txtNameLabel.Name = "txtNameLabel"
        Me.txtNameLabel.Size = New Telerik.Reporting.Drawing.SizeU(New Telerik.Reporting.Drawing.Unit(9.6000003814697266R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0.60000002384185791R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.txtNameLabel.Style.BorderColor.Bottom = System.Drawing.Color.Black
        Me.txtNameLabel.Style.BorderStyle.Bottom = Telerik.Reporting.Drawing.LineType.Solid
        Me.txtNameLabel.Style.BorderWidth.Bottom = New Telerik.Reporting.Drawing.Unit(1.0R, Telerik.Reporting.Drawing.UnitType.Pixel)
        Me.txtNameLabel.Style.Font.Size = New Telerik.Reporting.Drawing.Unit(10.0R, Telerik.Reporting.Drawing.UnitType.Point)
        Me.txtNameLabel.Style.Font.Style = System.Drawing.FontStyle.Bold
        Me.txtNameLabel.Style.TextAlign = Telerik.Reporting.Drawing.HorizontalAlign.Left
        Me.txtNameLabel.Style.VerticalAlign = Telerik.Reporting.Drawing.VerticalAlign.Middle
        Me.txtNameLabel.Text = "Name"
        '
        'gfSubCategory
        '
        Me.gfSubCategory.Name = "gfSubCategory"
        Me.gfSubCategory.Size = New Telerik.Reporting.Drawing.SizeU(New Telerik.Reporting.Drawing.Unit(19.0R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(0R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.gfSubCategory.Visible = False
        '
        'groupCategory
        '
        Me.groupCategory.GroupFooter = Me.gfCategory
        Me.groupCategory.GroupHeader = Me.ghCategory
        Me.groupCategory.Grouping.AddRange(New Telerik.Reporting.Data.GroupExpression() {New Telerik.Reporting.Data.GroupExpression("Category")})
        Me.groupCategory.Sorting.AddRange(New Telerik.Reporting.Data.SortExpression() {New Telerik.Reporting.Data.SortExpression("Category")})
        '
        'groupSubCategory
        '
        Me.groupSubCategory.GroupFooter = Me.gfSubCategory
        Me.groupSubCategory.GroupHeader = Me.ghSubCategory
        Me.groupSubCategory.Grouping.AddRange(New Telerik.Reporting.Data.GroupExpression() {New Telerik.Reporting.Data.GroupExpression("SubCategory")})
        Me.groupSubCategory.Sorting.AddRange(New Telerik.Reporting.Data.SortExpression() {New Telerik.Reporting.Data.SortExpression("SubCategory")})
        '
        'GroupReport
        '
        Me.DataSource = Me.adapter
        Me.Groups.AddRange(New Telerik.Reporting.Group() {Me.groupCategory, Me.groupSubCategory})
        Me.Items.AddRange(New Telerik.Reporting.ReportItemBase() {Me.ghCategory, Me.gfCategory, Me.ghSubCategory, Me.gfSubCategory, Me.detail})
        Me.PageSettings.Landscape = False
        Me.PageSettings.Margins.Bottom = New Telerik.Reporting.Drawing.Unit(1.0R, Telerik.Reporting.Drawing.UnitType.Cm)
        Me.PageSettings.Margins.Left = New Telerik.Reporting.Drawing.Unit(1.0R, Telerik.Reporting.Drawing.UnitType.Cm)
        Me.PageSettings.Margins.Right = New Telerik.Reporting.Drawing.Unit(1.0R, Telerik.Reporting.Drawing.UnitType.Cm)
        Me.PageSettings.Margins.Top = New Telerik.Reporting.Drawing.Unit(1.0R, Telerik.Reporting.Drawing.UnitType.Cm)
        Me.PageSettings.PaperKind = System.Drawing.Printing.PaperKind.A4
        Me.PageSettings.PaperSize = New Telerik.Reporting.Drawing.SizeU(New Telerik.Reporting.Drawing.Unit(21.003179550170898R, Telerik.Reporting.Drawing.UnitType.Cm), New Telerik.Reporting.Drawing.Unit(29.68889045715332R, Telerik.Reporting.Drawing.UnitType.Cm))
        Me.Style.BackgroundColor = System.Drawing.Color.White
        Me.Style.Color = System.Drawing.Color.Black
        Me.Style.Font.Name = "Arial"
        Me.Style.Font.Size = New Telerik.Reporting.Drawing.Unit(12.0R, Telerik.Reporting.Drawing.UnitType.Point)
        Me.Style.Font.Style = System.Drawing.FontStyle.Regular
        Me.Style.VerticalAlign = Telerik.Reporting.Drawing.VerticalAlign.Middle
    End Sub
End Class
