' Gives a query part a back-reference to the BaseUQuery that owns it, plus slots for
' ColumnsParent, RowsParent and PagesParent objects. Each property is a plain read and write of a
' private field, with no validation or change notification, so whatever was last assigned is
' returned, including Nothing. The subclasses in PartsTypeWriter.vb fill WithParent from their
' constructors.
Namespace Connectors.MSOlap80.AdomdInterop.Query

    Partial Public Class ItemsParts

        Inherits BaseObject
#Region "Members"

#Region "Public Properties"

#Region "WithParent"
        ''' <summary>
        ''' Backing field for the owning query; it stays Nothing until a constructor or caller
        ''' assigns it.
        ''' </summary>
        Private _WithParent As BaseUQuery
        Public Property [WithParent]() As BaseUQuery
            Get
                Return _WithParent
            End Get
            Set(ByVal value As BaseUQuery)
                _WithParent = value
            End Set
        End Property

#End Region

#Region "ColumnsParent"
        Private _ColumnsParent As ColumnsParent
        Public Property ColumnsParent() As ColumnsParent
            Get
                Return _ColumnsParent
            End Get
            Set(ByVal value As ColumnsParent)
                _ColumnsParent = value
            End Set
        End Property

#End Region

#Region "RowsParent"
        Private _RowsParent As RowsParent
        Public Property RowsParent() As RowsParent
            Get
                Return _RowsParent
            End Get
            Set(ByVal value As RowsParent)
                _RowsParent = value
            End Set
        End Property

#End Region

#Region "PagesParent"
        Private _PagesParent As PagesParent
        Public Property PagesParent() As PagesParent
            Get
                Return _PagesParent
            End Get
            Set(ByVal value As PagesParent)
                _PagesParent = value
            End Set
        End Property

#End Region

#End Region
#End Region
    End Class

End Namespace
