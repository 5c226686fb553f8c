Imports System.Windows.Forms
Imports Prilelia.IP.Types

Namespace Controls

    ''' <summary>
    ''' The log-in fields of the sign-in dialog: user, password and, where the caller gives a list,
    ''' the company.
    ''' </summary>
    Public Class Login
        Inherits UserControl

        ''' <summary>
        ''' Labels sit at Left 12 and inputs at Left 110. Rows step 38 pixels (18, 56, 94 for
        ''' labels), and each input sits 3 pixels above its label so the text lines up.
        ''' </summary>
        Private ReadOnly _lblUser As New Label With {.Text = "User", .Left = 12, .Top = 18, .Width = 90}
        ''' <summary>
        ''' TabIndex 0, 1 and 2 give the tab order user, password, company.
        ''' </summary>
        Private ReadOnly _txtUser As New TextBox With {.Name = "txtUser", .Left = 110, .Top = 15, .Width = 260, .TabIndex = 0}
        Private ReadOnly _lblPassword As New Label With {.Text = "Password", .Left = 12, .Top = 56, .Width = 90}
        ''' <summary>
        ''' UseSystemPasswordChar masks the typed password while Text still returns it in full.
        ''' </summary>
        Private ReadOnly _txtPassword As New TextBox With {.Name = "txtPassword", .Left = 110, .Top = 53, .Width = 260, .UseSystemPasswordChar = True, .TabIndex = 1}
        Private ReadOnly _lblCompany As New Label With {.Text = "Company", .Left = 12, .Top = 94, .Width = 90}
        ''' <summary>
        ''' DropDownList allows no typing, so Company is always a list item or Nothing.
        ''' </summary>
        Private ReadOnly _cboCompany As New ComboBox With {.Name = "cboCompany", .Left = 110, .Top = 91, .Width = 260, .DropDownStyle = ComboBoxStyle.DropDownList, .TabIndex = 2}

        Public Sub New()
            ' The controls are added once, and InitialiseControl only changes their content and
            ' visibility.
            Controls.AddRange(New Control() {_lblUser, _txtUser, _lblPassword, _txtPassword, _lblCompany, _cboCompany})
        End Sub

        Public ReadOnly Property User As String
            Get
                Return _txtUser.Text
            End Get
        End Property

        Public ReadOnly Property Password As String
            Get
                Return _txtPassword.Text
            End Get
        End Property

        ''' <summary>The company picked, or Nothing where no list was given.</summary>
        Public ReadOnly Property Company As Object
            Get
                ' Returns the bound PrileliaCompanyInterface item as Object, so callers must cast
                ' it.
                Return _cboCompany.SelectedItem
            End Get
        End Property

        Public Property UserNameReadOnly As Boolean
            Get
                Return _txtUser.ReadOnly
            End Get
            Set(value As Boolean)
                _txtUser.ReadOnly = value
            End Set
        End Property

        ''' <summary>
        ''' The company list is optional. When it is Nothing, the company row is hidden and Company
        ''' returns Nothing.
        ''' </summary>
        Public Sub InitialiseControl(userName As String, password As String, companies As IEnumerable(Of PrileliaCompanyInterface), displayMember As String)
            _txtUser.Text = userName
            _txtPassword.Text = password
            ' ToList runs the enumerable once and gives the combo box a list it can bind to.
            ' Nothing clears any earlier binding.
            _cboCompany.DataSource = If(companies Is Nothing, Nothing, companies.ToList())
            ' An empty displayMember keeps the previous DisplayMember. If none was ever set, items
            ' show their ToString text.
            If Not String.IsNullOrEmpty(displayMember) Then _cboCompany.DisplayMember = displayMember
            _lblCompany.Visible = companies IsNot Nothing
            _cboCompany.Visible = companies IsNot Nothing
            ' The caret goes where typing is needed. With userName "" it lands in the user box,
            ' and with a known user it lands in the password box.
            ActiveControl = If(String.IsNullOrEmpty(userName), CType(_txtUser, Control), _txtPassword)
        End Sub

    End Class

End Namespace
