' Extends the standard label with a Type property that applies one of three preset font and colour
' styles, a designer-visible link to another control, and an AutoFormat option. When AutoFormat is
' on, AutoSize and TabIndex are forced when the control is created. Designer attributes group all
' three properties under one category.
Imports System.ComponentModel

<System.Drawing.ToolboxBitmap(GetType(System.Windows.Forms.Label))> _
Public Class EnhancedLabel
    Inherits System.Windows.Forms.Label
    ''' <summary>
    ''' Each value selects a font and colour pairing that the Type setter applies.
    ''' </summary>
    Public Enum enumLabelType
        Normal = 0
        Title = 1
        FieldValidator = 2
    End Enum
    ''' <summary>
    ''' Starts as Normal (0), but only an assignment to Type changes the font and colour.
    ''' </summary>
    Private m_Type As enumLabelType

    ''' <summary>
    ''' Stored and returned by RelatedControl; WithEvents lets Handles clauses in this class bind to
    ''' its events.
    ''' </summary>
    Dim WithEvents m_relatedControl As System.Windows.Forms.Control
    ''' <summary>
    ''' Read in OnCreateControl, so it must be set before the control is created to matter.
    ''' </summary>
    Private m_bolAutoFormat As Boolean = False
    <Category("EnhancedLabel Settings"), Description("Set Label Type"), DefaultValue(GetType(enumLabelType), "Normal")> _
    Public Property Type() As enumLabelType
        Get
            Return m_Type
        End Get
        Set(ByVal Value As enumLabelType)
            ' Styling is applied at assignment, so a later direct change to Font or ForeColor
            ' overrides the preset until Type is set again.
            m_Type = Value
            If m_Type = enumLabelType.Normal Then
                Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                Me.ForeColor = System.Drawing.SystemColors.ControlText
            ElseIf m_Type = enumLabelType.Title Then
                Me.Font = New System.Drawing.Font("Lucida Calligraphy", 11.25!, CType((System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic), System.Drawing.FontStyle), System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                Me.ForeColor = System.Drawing.SystemColors.HotTrack
            ElseIf m_Type = enumLabelType.FieldValidator Then
                ' Same font as Normal; only the red colour tells a validator apart.
                Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
                Me.ForeColor = System.Drawing.Color.Red
            End If
        End Set
    End Property

    <Category("EnhancedLabel Settings"), Description("Set the Control to be related to EnhancedLabel"), DefaultValue(GetType(Object), "Nothing")> _
    Public Property RelatedControl() As System.Windows.Forms.Control
        Get
            Return m_relatedControl
        End Get
        Set(ByVal Value As System.Windows.Forms.Control)
            m_relatedControl = Value
        End Set
    End Property

    <Category("EnhancedLabel Settings"), Description("Set AutoSize=True and TabIndex=0 automatically"), DefaultValue(False)> _
    Public Property AutoFormat() As Boolean
        Get
            Return m_bolAutoFormat
        End Get
        Set(ByVal Value As Boolean)
            m_bolAutoFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' Runs when the control is created, so changing AutoFormat afterwards does not resize or
    ''' reorder the label.
    ''' </summary>
    Protected Overrides Sub OnCreateControl()
        Try
            If m_bolAutoFormat = True Then
                AutoSize = True
                TabIndex = 0
            End If
        Catch ex As Exception
            Throw ex
        End Try
    End Sub
End Class
