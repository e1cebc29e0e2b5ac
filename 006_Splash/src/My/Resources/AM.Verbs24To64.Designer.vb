Namespace My.Resources

    Partial Friend Class AM

        Friend Shared ReadOnly Property Verb_24_EquationTilde() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_EquationTilde", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_EquationTripleIntegral() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_EquationTripleIntegral", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_EquationVectorArrow() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_EquationVectorArrow", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_ExportEMF() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_ExportEMF", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_ExportJPEG() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_ExportJPEG", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_ExportPageAsDocument() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_ExportPageAsDocument", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_ExportPNG() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_ExportPNG", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_FlipHorizontal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_FlipHorizontal", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_FlipVertical() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_FlipVertical", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_FullScreen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_FullScreen", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Group() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Group", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_ImportImageLibrary() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_ImportImageLibrary", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Increment() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Increment", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Jump0() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Jump0", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Jump1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Jump1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Jump2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Jump2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Jump3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Jump3", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Jump4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Jump4", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Jump5() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Jump5", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Jump6() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Jump6", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Jump7() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Jump7", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Left() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Left", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Merge() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Merge", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_MouseLargeStep() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_MouseLargeStep", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_MouseMediumStep() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_MouseMediumStep", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_MouseSmallStep() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_MouseSmallStep", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_NewDocument() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_NewDocument", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Open() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Open", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_PageClear() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_PageClear", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_PageDelete() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_PageDelete", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_PageInsertAfter() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_PageInsertAfter", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_PageInsertBefore() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_PageInsertBefore", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_PageMoveDown() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_PageMoveDown", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_PageMoveUp() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_PageMoveUp", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_PageNext() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_PageNext", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_PagePrevious() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_PagePrevious", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_PageSize() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_PageSize", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Paste() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Paste", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Print() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Print", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_PrintDirectly() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_PrintDirectly", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_PrintPreview() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_PrintPreview", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Redo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Redo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Right() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Right", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_RotateLeft() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_RotateLeft", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_RotateRight() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_RotateRight", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Save() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Save", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_SaveAs() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_SaveAs", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_SaveAsWorksheet() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_SaveAsWorksheet", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_SelectAll() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_SelectAll", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_SelectNext() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_SelectNext", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_SelectNone() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_SelectNone", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_SelectPrevious() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_SelectPrevious", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_SendBack() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_SendBack", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_SpreadHorizontal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_SpreadHorizontal", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_SpreadVertical() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_SpreadVertical", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Stack() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Stack", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Start() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Start", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_SyncCursor() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_SyncCursor", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_TextLarger() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_TextLarger", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_TextSmaller() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_TextSmaller", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_TidyAngle() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_TidyAngle", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_TidyGrid() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_TidyGrid", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_TidyShape() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_TidyShape", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Undo() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Undo", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Ungroup() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Ungroup", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Up() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Up", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_UserTeacher() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_UserTeacher", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_UserUser() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_UserUser", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_Zoom100() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_Zoom100", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_ZoomIn() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_ZoomIn", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_ZoomOut() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_ZoomOut", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_ZoomPage() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_ZoomPage", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_24_ZoomWidth() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_24_ZoomWidth", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_48_ToggleInstructions() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_48_ToggleInstructions", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_AlignBottom() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_AlignBottom", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_AlignCentre() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_AlignCentre", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_AlignLeft() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_AlignLeft", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_AlignMiddle() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_AlignMiddle", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_AlignRight() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_AlignRight", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_AlignTop() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_AlignTop", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_BringFront() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_BringFront", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_Cancel() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_Cancel", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_Choose() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_Choose", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_Complete() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_Complete", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_ConfigDocument() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_ConfigDocument", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_Copy() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_Copy", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_Cut() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_Cut", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_Decrement() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_Decrement", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_Delete() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_Delete", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_Down() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_Down", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_EditPaper() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_EditPaper", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_EqualiseHeight() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_EqualiseHeight", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_EqualiseWidth() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_EqualiseWidth", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_ExportEMF() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_ExportEMF", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_ExportJPEG() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_ExportJPEG", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_ExportPageAsDocument() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_ExportPageAsDocument", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_ExportPDF() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_ExportPDF", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_ExportPNG() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_ExportPNG", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_FlipHorizontal() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_FlipHorizontal", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_FlipVertical() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_FlipVertical", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_FullScreen() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_FullScreen", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_Group() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_Group", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_ImportImageLibrary() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_ImportImageLibrary", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_Increment() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_Increment", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_Jump0() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_Jump0", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_Jump1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_Jump1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_Jump2() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_Jump2", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_Jump3() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_Jump3", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

        Friend Shared ReadOnly Property Verb_64_Jump4() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Verb_64_Jump4", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property

    End Class
End Namespace
