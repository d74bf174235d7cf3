' Stand-in for DevExpress.XtraGrid (the DevExpress WinForms suite is not served by any registry).
' GridControl shows its data source in a Windows Forms DataGridView per level: the main view, then
' each level of LevelTree bound through its RelationName to the row chosen above it. A GridView's
' columns are the DataGridView's columns, so a caption, width or visibility set on them shows.
Namespace XtraGrid

    Public Class GridControl
        Inherits Panel

        Public Sub New()
            LevelTree = New GridLevelNode(Me, Nothing)
        End Sub

        Public Property MainView As Views.Grid.GridView

        Public ReadOnly Property LevelTree As GridLevelNode

        Public Property DataSource As Object

        ''' <summary>
        ''' Shows the main view bound to the data source.
        ''' </summary>
        Public Sub ForceInitialize()
            Controls.Clear()
            If MainView Is Nothing Then Return
            MainView.Detalhe = Nothing
            MainView.Tabela.DataSource = DataSource
            Mostra(MainView)
        End Sub

        ''' <summary>
        ''' Shows a level under the view above it, with the rows that its relation gives for the row
        ''' chosen there.
        ''' </summary>
        Friend Sub MostraNivel(pNivel As GridLevelNode)
            Dim objPai As Views.Grid.GridView = If(pNivel.Pai.Pai Is Nothing, MainView, pNivel.Pai.LevelTemplate)
            Dim objDados As DataSet = TryCast(DataSource, DataTable)?.DataSet
            If objPai Is Nothing OrElse Not Controls.Contains(objPai.Tabela) OrElse objDados Is Nothing OrElse Not objDados.Relations.Contains(pNivel.RelationName) Then Return
            objPai.Relacao = pNivel.RelationName
            objPai.Detalhe = pNivel.LevelTemplate
            pNivel.LevelTemplate.Detalhe = Nothing
            Mostra(pNivel.LevelTemplate)
            objPai.AtualizaDetalhe()
        End Sub

        Private Sub Mostra(pView As Views.Grid.GridView)
            pView.Tabela.Dock = DockStyle.Top
            Controls.Add(pView.Tabela)
            pView.Tabela.BringToFront()
        End Sub
    End Class

    Public Class GridLevelNode
        Private ReadOnly objGrid As GridControl
        Private objTemplate As Views.Grid.GridView

        Friend Sub New(pGrid As GridControl, pPai As GridLevelNode)
            objGrid = pGrid
            Pai = pPai
        End Sub

        Friend ReadOnly Property Pai As GridLevelNode

        Public Property RelationName As String = String.Empty

        ''' <summary>
        ''' The view of this level, shown under the level above as soon as it is set.
        ''' </summary>
        Public Property LevelTemplate As Views.Grid.GridView
            Get
                Return objTemplate
            End Get
            Set(value As Views.Grid.GridView)
                objTemplate = value
                If value IsNot Nothing Then objGrid.MostraNivel(Me)
            End Set
        End Property

        Public ReadOnly Property Nodes As New GridLevelNodeCollection(Me)

        Friend ReadOnly Property Grid As GridControl
            Get
                Return objGrid
            End Get
        End Property
    End Class

    Public Class GridLevelNodeCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridLevelNode)

        Private ReadOnly objDono As GridLevelNode

        Friend Sub New(pDono As GridLevelNode)
            objDono = pDono
        End Sub

        ''' <summary>
        ''' Adds a child level under this collection's node.
        ''' </summary>
        Public Function Add() As GridLevelNode
            Dim objNo As New GridLevelNode(objDono.Grid, objDono)
            MyBase.Add(objNo)
            Return objNo
        End Function
    End Class

End Namespace

Namespace XtraGrid.Views.Grid

    Public Enum ScrollStyleFlags
        None = 0
        LiveVertScroll = 1
        LiveHorzScroll = 2
    End Enum

    Public Class OptionsBehavior
        Public Property Editable As Boolean = True
        Public Property EditorShowMode As Utils.EditorShowMode
    End Class

    Public Class OptionsCustomization
        Public Property AllowQuickHideColumns As Boolean = True
        Public Property AllowColumnResizing As Boolean = True
        Public Property AllowColumnMoving As Boolean = True
        Public Property AllowGroup As Boolean = True
        Public Property AllowFilter As Boolean = True
    End Class

    Public Class OptionsView
        Public Property ShowGroupPanel As Boolean = True
        Public Property ColumnAutoWidth As Boolean = True
    End Class

    Public Class OptionsSelection
        Public Property MultiSelect As Boolean
        Public Property EnableAppearanceFocusedCell As Boolean = True
        Public Property EnableAppearanceFocusedRow As Boolean = True
    End Class

    Public Class GridViewAppearances
        Public ReadOnly Property SelectedRow As New Utils.AppearanceObject
        Public ReadOnly Property FocusedRow As New Utils.AppearanceObject
        Public ReadOnly Property HeaderPanel As New Utils.AppearanceObject
    End Class

    Public Class OptionsColumn
        Public Property AllowEdit As Boolean = True
    End Class

    ''' <summary>
    ''' A column of the view: the DataGridView column that shows one field of the data source.
    ''' </summary>
    Public Class GridColumn
        Friend ReadOnly Coluna As DataGridViewTextBoxColumn

        Friend Sub New(pCampo As String)
            Coluna = New DataGridViewTextBoxColumn With {.DataPropertyName = pCampo, .Name = pCampo, .HeaderText = pCampo}
        End Sub

        Public Property Caption As String
            Get
                Return Coluna.HeaderText
            End Get
            Set(value As String)
                Coluna.HeaderText = value
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return Coluna.Width
            End Get
            Set(value As Integer)
                Coluna.Width = value
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return Coluna.Visible
            End Get
            Set(value As Boolean)
                Coluna.Visible = value
            End Set
        End Property

        Public ReadOnly Property OptionsColumn As New OptionsColumn
        Public ReadOnly Property AppearanceCell As New Utils.AppearanceObject
    End Class

    Public Class GridColumnCollection
        Inherits System.Collections.ObjectModel.Collection(Of GridColumn)
    End Class

    Public Class GridView
        Friend ReadOnly Tabela As New DataGridView With {.AutoGenerateColumns = False, .ReadOnly = True, .AllowUserToAddRows = False, .Height = 120}

        ''' <summary>
        ''' The view of the level below, and the relation that gives its rows.
        ''' </summary>
        Friend Detalhe As GridView
        Friend Relacao As String

        Public Sub New()
            AddHandler Tabela.CurrentCellChanged, Sub() AtualizaDetalhe()
        End Sub

        ''' <summary>
        ''' Shows in the level below the rows related to the chosen row.
        ''' </summary>
        Friend Sub AtualizaDetalhe()
            If Detalhe Is Nothing Then Return
            Detalhe.Tabela.DataSource = TryCast(Tabela.CurrentRow?.DataBoundItem, DataRowView)?.CreateChildView(Relacao)
            Detalhe.AtualizaDetalhe()
        End Sub


        Public Property ViewCaption As String = String.Empty
        Public Property ScrollStyle As ScrollStyleFlags
        Public Property ColumnPanelRowHeight As Integer
        Public ReadOnly Property OptionsBehavior As New OptionsBehavior
        Public ReadOnly Property OptionsCustomization As New OptionsCustomization
        Public ReadOnly Property OptionsView As New OptionsView
        Public ReadOnly Property OptionsSelection As New OptionsSelection
        Public ReadOnly Property Appearance As New GridViewAppearances
        Public ReadOnly Property Columns As New GridColumnCollection

        ''' <summary>
        ''' Makes one column per column of the table, in its order.
        ''' </summary>
        Public Sub PopulateColumns(pTabela As DataTable)
            Columns.Clear()
            Tabela.Columns.Clear()
            For Each objCampo As DataColumn In pTabela.Columns
                Dim objColuna As New GridColumn(objCampo.ColumnName)
                Columns.Add(objColuna)
                Tabela.Columns.Add(objColuna.Coluna)
            Next
        End Sub
    End Class

End Namespace
