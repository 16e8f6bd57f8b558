Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing

Namespace ManagerProcedureForms

    ''' <summary>
    '''Внедрение EventArgs на события 
    ''' </summary>
    Public Class CellFormatEventArgs
        Inherits EventArgs

        ''' <summary>
        ''' Row and Column are settable, but Paint never reads them back; only the brushes, font,
        ''' text, dispose flags and UseBaseClassDrawing affect drawing.
        ''' </summary>
        Private _Column As Integer
        Private _Row As Integer
        ''' <summary>
        ''' When only TextFont is set, the value is still formatted as usual but Paint draws it
        ''' itself with this font.
        ''' </summary>
        Private _TextFont As Font
        ''' <summary>
        ''' BackBrush is ignored on the current row, which is always light gray.
        ''' </summary>
        Private _BackBrush As Brush
        Private _ForeBrush As Brush
        ''' <summary>
        ''' A dispose flag makes Paint dispose the matching object after drawing; set it only for an
        ''' object created for this one event, never for a shared one.
        ''' </summary>
        Private _TextFontDispose As Boolean
        Private _BackBrushDispose As Boolean
        Private _ForeBrushDispose As Boolean
        Private _UseBaseClassDrawing As Boolean
        ''' <summary>
        ''' The value is read once before the event is raised; it may be DBNull.Value when the field
        ''' is empty.
        ''' </summary>
        Private _currentCellValue As Object
        Private _Source As CurrencyManager
        ''' <summary>
        ''' Nothing means the formatted cell value is drawn; any other string, even an empty one,
        ''' replaces it and forces custom drawing.
        ''' </summary>
        Private _Text As String

        ''' <summary>
        ''' конструктор класса
        ''' </summary>
        ''' <param name="rowNumber">числовой номер строки</param>
        ''' <param name="columnNumber">числовой номер колонки</param>
        ''' <param name="value">значение ячейки</param>
        ''' <param name="source">менеджер записей</param>
        Public Sub New(ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal value As Object, ByVal source As CurrencyManager)
            ' Row is the position in the currency manager, and Column the index among the table
            ' style's column styles.
            _Row = rowNumber
            _Column = columnNumber
            _TextFont = Nothing
            _BackBrush = Nothing
            _ForeBrush = Nothing
            _TextFontDispose = False
            _BackBrushDispose = False
            _ForeBrushDispose = False
            ' With these defaults a handler that changes nothing gets standard base drawing plus
            ' the current-row highlight.
            _UseBaseClassDrawing = True
            _currentCellValue = value
            ' Comparing Source.Position with Row tells a handler whether the event concerns the
            ' current row.
            _Source = source
            _Text = Nothing
        End Sub

        ''' <summary>
        ''' менеджер записей 
        ''' </summary>
        Public ReadOnly Property Source() As CurrencyManager
            Get
                Return _Source
            End Get
        End Property

        ''' <summary>
        ''' Устанавливает числовой номера колонки в наборе данных 
        ''' соответствующий  события
        ''' </summary>
        Public Property Column() As Integer
            Get
                Return _Column
            End Get
            Set(ByVal Value As Integer)
                _Column = Value
            End Set
        End Property

        ''' <summary>
        ''' числовой номер строки в наборе данных
        ''' En:соответствующий  события 
        ''' </summary>
        Public Property Row() As Integer
            Get
                Return _Row
            End Get
            Set(ByVal Value As Integer)
                _Row = Value
            End Set
        End Property

        ''' <summary>
        ''' шрифт, используемый для отображения ячейки, 
        ''' En: соответствующей событию. 
        ''' Может быть Nothing, тогда шрифт по умолчанию
        ''' </summary>
        Public Property TextFont() As Font
            Get
                Return _TextFont
            End Get
            Set(ByVal Value As Font)
                _TextFont = Value
            End Set
        End Property

        ''' <summary>
        ''' кисть заднего плана, используемая для рисования ячейки,  
        ''' соответствующей событию
        ''' </summary>
        Public Property BackBrush() As Brush
            Get
                Return _BackBrush
            End Get
            Set(ByVal Value As Brush)
                _BackBrush = Value
            End Set
        End Property

        ''' <summary>
        ''' цвет шрифта, используемый для рисования ячейки,  
        ''' соответствующей событию 
        ''' </summary>
        Public Property ForeBrush() As Brush
            Get
                Return _ForeBrush
            End Get
            Set(ByVal Value As Brush)
                _ForeBrush = Value
            End Set
        End Property

        ''' <summary>
        ''' Объект шрифт  используемый  ячейкой, 
        ''' соответствующей событию, 
        ''' Объект освобождается событием
        ''' </summary>
        Public Property TextFontDispose() As Boolean
            Get
                Return _TextFontDispose
            End Get
            Set(ByVal Value As Boolean)
                _TextFontDispose = Value
            End Set
        End Property

        ''' <summary>
        ''' Задний фон для ячейки, 
        ''' соответствующей событию, 
        ''' освобождается событием
        ''' </summary>
        Public Property BackBrushDispose() As Boolean
            Get
                Return _BackBrushDispose
            End Get
            Set(ByVal Value As Boolean)
                _BackBrushDispose = Value
            End Set
        End Property

        ''' <summary>
        '''Цвет шрифт для ячейки, 
        ''' соответствующей событию, 
        ''' освобождается событием
        ''' </summary>
        Public Property ForeBrushDispose() As Boolean
            Get
                Return _ForeBrushDispose
            End Get
            Set(ByVal Value As Boolean)
                _ForeBrushDispose = Value
            End Set
        End Property

        ''' <summary>
        '''Если True(default)- вызываются стандартные методы рисования,
        '''В противном случае, рисование выполняется только настраиваемым методом paint над
        '''соответствующей ячейки
        ''' </summary>
        Public Property UseBaseClassDrawing() As Boolean
            Get
                Return _UseBaseClassDrawing
            End Get
            Set(ByVal Value As Boolean)
                _UseBaseClassDrawing = Value
            End Set
        End Property

        ''' <summary>
        '''Текущее значение ячейки
        ''' </summary>
        Public ReadOnly Property CurrentCellValue() As Object
            Get
                Return _currentCellValue
            End Get
        End Property

        ''' <summary>
        ''' Свойство свойство заменяет текст ячейки(оригинальный) на 
        ''' установленные  в событии
        ''' </summary>
        Public Property Text() As String
            Get
                Return _Text
            End Get
            Set(ByVal Value As String)
                _Text = Value
            End Set
        End Property

    End Class

    ''' <summary>
    '''Внедрение EventArgs на события 
    ''' </summary>
    Public Class CellEditStateEventArgs
        Inherits EventArgs
        Private _Column As Integer
        Private _Row As Integer
        Private _currentCellValue As Object
        Private _Source As CurrencyManager
        Private _ReadOnly As Boolean


        ''' <summary>
        ''' конструктор события
        ''' </summary>
        ''' <param name="rowNumber">числовой номер строки</param>
        ''' <param name="columnNumber">числовой номер колонки</param>
        ''' <param name="value">значение ячейки</param>
        ''' <param name="source">менеджер записей</param>
        Public Sub New(ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal value As Object, ByVal source As CurrencyManager)
            _Row = rowNumber
            _Column = columnNumber
            _currentCellValue = value
            _Source = source
            ' Editing is opt-in: a column with no SetCellEditState handler never enters edit mode.
            _ReadOnly = True
        End Sub

        ''' <summary>
        ''' менедер записей 
        ''' </summary>
        Public ReadOnly Property Source() As CurrencyManager
            Get
                Return _Source
            End Get
        End Property

        ''' <summary>
        ''' Устанавливает числовой номера колонки в наборе данных 
        ''' соответствующий  события
        ''' </summary>
        Public Property Column() As Integer
            Get
                Return _Column
            End Get
            Set(ByVal Value As Integer)
                _Column = Value
            End Set
        End Property

        ''' <summary>
        ''' числовой номер строки в наборе данных
        ''' En:соответствующий  события 
        ''' </summary>
        Public Property Row() As Integer
            Get
                Return _Row
            End Get
            Set(ByVal Value As Integer)
                _Row = Value
            End Set
        End Property

        ''' <summary>
        ''' Текущее значение ячейки
        ''' </summary>
        Public ReadOnly Property CurrentCellValue() As Object
            Get
                Return _currentCellValue
            End Get
        End Property

        ''' <summary>
        ''' Если True, режим редактирования ячейки 
        ''' не запускается
        ''' </summary>
        Public Property [ReadOnly]() As Boolean
            Get
                Return _ReadOnly
            End Get
            Set(ByVal Value As Boolean)
                _ReadOnly = Value
            End Set
        End Property
    End Class


    ''' <summary>
    '''Внедрение EventArgs на события 
    ''' </summary>
    Public Class CellValueCommitEventArgs
        Inherits EventArgs

        Private _Column As Integer
        Private _Row As Integer
        Private _Source As CurrencyManager
        ''' <summary>
        ''' Holds the text box text; whatever a handler leaves here replaces that text, and the base
        ''' commit then processes it as if typed.
        ''' </summary>
        Private _Value As String


        ''' <summary>
        ''' конструктор события
        ''' </summary>
        ''' <param name="rowNumber">числовой номер строки</param>
        ''' <param name="columnNumber">числовой номер колонки</param>
        ''' <param name="source">менеджер записей</param>
        ''' <param name="value">введенный текст</param>
        Public Sub New(ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal source As CurrencyManager, ByVal value As String)
            _Row = rowNumber
            _Column = columnNumber
            _Source = source
            _Value = value
        End Sub

        ''' <summary>
        ''' менедер записей 
        ''' </summary>
        Public ReadOnly Property Source() As CurrencyManager
            Get
                Return _Source
            End Get
        End Property

        ''' <summary>
        ''' Устанавливает числовой номера колонки в наборе данных 
        ''' соответствующий  события
        ''' </summary>
        Public Property Column() As Integer
            Get
                Return _Column
            End Get
            Set(ByVal Value As Integer)
                _Column = Value
            End Set
        End Property

        ''' <summary>
        ''' числовой номер строки в наборе данных
        ''' En:соответствующий  события 
        ''' </summary>
        Public Property Row() As Integer
            Get
                Return _Row
            End Get
            Set(ByVal Value As Integer)
                _Row = Value
            End Set
        End Property

        ''' <summary>
        ''' Значение, в которой необходимо совершить проверку
        ''' </summary>
        Public Property Value() As String
            Get
                Return _Value
            End Get
            Set(ByVal Value As String)
                _Value = Value
            End Set
        End Property
    End Class


    ''' <summary>
    '''Внедрение EventArgs на события 
    ''' </summary>
    Public Class CellValueChangingEventArgs
        Inherits EventArgs

        Private _Column As Integer
        Private _Row As Integer
        Private _Source As CurrencyManager
        ''' <summary>
        ''' The object handed to the base setter; a handler may replace it, for example to normalise
        ''' the input.
        ''' </summary>
        Private _Value As Object


        ''' <summary>
        ''' конструктор события
        ''' </summary>
        ''' <param name="rowNumber">числовой номер строки</param>
        ''' <param name="columnNumber">числовой номер колонки</param>
        ''' <param name="source">менеджер записей</param>
        ''' <param name="value">новое значение ячейки</param>
        Public Sub New(ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal source As CurrencyManager, ByVal value As Object)
            _Row = rowNumber
            _Column = columnNumber
            _Source = source
            _Value = value
        End Sub

        ''' <summary>
        ''' менедер записей 
        ''' </summary>
        Public ReadOnly Property Source() As CurrencyManager
            Get
                Return _Source
            End Get
        End Property

        ''' <summary>
        ''' Устанавливает числовой номера колонки в наборе данных 
        ''' соответствующий  события
        ''' </summary>
        Public Property Column() As Integer
            Get
                Return _Column
            End Get
            Set(ByVal Value As Integer)
                _Column = Value
            End Set
        End Property

        ''' <summary>
        ''' числовой номер строки в наборе данных
        ''' En:соответствующий  события 
        ''' </summary>
        Public Property Row() As Integer
            Get
                Return _Row
            End Get
            Set(ByVal Value As Integer)
                _Row = Value
            End Set
        End Property

        ''' <summary>
        ''' Устанавливает  новое значение ячейки
        ''' </summary>
        Public Property Value() As Object
            Get
                Return _Value
            End Get
            Set(ByVal Value As Object)
                _Value = Value
            End Set
        End Property
    End Class

    ''' <summary>
    '''Внедрение EventArgs на события 
    ''' </summary>
    Public Class CellValueChangedEventArgs
        Inherits EventArgs

        Private _Column As Integer
        Private _Row As Integer
        ''' <summary>
        ''' No value is carried; handlers read the stored value through Source and Row.
        ''' </summary>
        Private _Source As CurrencyManager


        ''' <summary>
        ''' конструктор события
        ''' </summary>
        ''' <param name="rowNumber">числовой номер строки</param>
        ''' <param name="columnNumber">числовой номер колонки</param>
        ''' <param name="source">менеджер записей</param>
        Public Sub New(ByVal rowNumber As Integer, ByVal columnNumber As Integer, ByVal source As CurrencyManager)
            _Row = rowNumber
            _Column = columnNumber
            _Source = source
        End Sub

        ''' <summary>
        ''' менедер записей 
        ''' </summary>
        Public ReadOnly Property Source() As CurrencyManager
            Get
                Return _Source
            End Get
        End Property

        ''' <summary>
        ''' Устанавливает числовой номера колонки в наборе данных 
        ''' соответствующий  события
        ''' </summary>
        Public Property Column() As Integer
            Get
                Return _Column
            End Get
            Set(ByVal Value As Integer)
                _Column = Value
            End Set
        End Property

        ''' <summary>
        ''' числовой номер строки в наборе данных
        ''' En:соответствующий  события 
        ''' </summary>
        Public Property Row() As Integer
            Get
                Return _Row
            End Get
            Set(ByVal Value As Integer)
                _Row = Value
            End Set
        End Property
    End Class

End Namespace
