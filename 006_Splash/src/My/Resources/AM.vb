Namespace My.Resources
    
    Partial Friend Class AM
        Inherits Global.System.Object
        
        ''' <summary>
        ''' All getters below follow the same two-step pattern: look the name up, then cast the
        ''' result. The points about null and casting noted on this first one apply to every
        ''' property in the class.
        ''' </summary>
        Friend Shared ReadOnly Property Prompts_Square_Finish() As System.Drawing.Bitmap
            Get
                ' The string key is matched against the resource name as written, and
                ' ResourceManager compares names case-sensitively by default. Renaming the
                ' property does not rename the key, and renaming the resource without editing this
                ' string breaks the lookup.
                Dim obj As Object = ResourceManager.GetObject("Prompts_Square_Finish", resourceCulture)
                ' If no resource with this key exists for the culture or its fallbacks, obj is
                ' Nothing and CType returns Nothing, so callers can receive Nothing rather than an
                ' exception. If the key names a non-Bitmap resource, such as an Icon or a string,
                ' CType throws InvalidCastException here.
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' Nothing in this class caches results. Each access repeats the lookup, so a caller that
        ''' draws the same image often can keep the returned reference instead of reading the
        ''' property again.
        ''' </summary>
        Friend Shared ReadOnly Property Prompts_Square_Start() As System.Drawing.Bitmap
            Get
                ' The Square prompt set has only Start and Finish keys, with no Choose or Cancel
                ' key, unlike the Triangle set further down. Code that builds a Square key by
                ' adding a stage name to "Prompts_Square_" can reach only these two properties.
                Dim obj As Object = ResourceManager.GetObject("Prompts_Square_Start", resourceCulture)
                ' The cast does not resize or convert the image. Whatever Bitmap the resource
                ' holds under the key reaches the caller at its stored size and format.
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' StretchH and StretchV differ only in their last character. Swapping that letter in a key
        ''' string does not fail: it returns the other image. A mix-up here therefore shows on
        ''' screen rather than as Nothing or an exception.
        ''' </summary>
        Friend Shared ReadOnly Property Prompts_StretchH() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_StretchH", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_StretchV() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_StretchV", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' The underscore between Tab and Keys is part of the key. A lookup written as
        ''' "Prompts_TabKeys" matches no resource, and by the rule on the first property it yields
        ''' Nothing.
        ''' </summary>
        Friend Shared ReadOnly Property Prompts_Tab_Keys() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_Tab_Keys", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' The Tally2 prompts and the TallyDiagonal_64 and TallyVertical_64 images further down use
        ''' distinct keys. Replacing one of these images does not change the others.
        ''' </summary>
        Friend Shared ReadOnly Property Prompts_Tally2_Diagonal() As System.Drawing.Bitmap
            Get
                ' The digit in Tally2 is part of the literal key text. The lookup matches the
                ' whole string as written and does not compute anything from the digit.
                Dim obj As Object = ResourceManager.GetObject("Prompts_Tally2_Diagonal", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_Tally2_Vertical() As System.Drawing.Bitmap
            Get
                ' Vertical pairs with Diagonal above. The two orientations are separate keys, so a
                ' caller that chooses between them by orientation needs both resources present, or
                ' one branch returns Nothing.
                Dim obj As Object = ResourceManager.GetObject("Prompts_Tally2_Vertical", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' The five TextLine keys (Choose, Finish, Flow, Start, Type) sit here in order of their
        ''' names. Their position in this class says nothing about the order in which the prompts
        ''' appear.
        ''' </summary>
        Friend Shared ReadOnly Property Prompts_TextLine_Choose() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_TextLine_Choose", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_TextLine_Finish() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_TextLine_Finish", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_TextLine_Flow() As System.Drawing.Bitmap
            Get
                ' Flow and Finish share the prefix "Prompts_TextLine_F". Keys are matched as whole
                ' strings, so a truncated name such as "Prompts_TextLine_F" finds neither image.
                Dim obj As Object = ResourceManager.GetObject("Prompts_TextLine_Flow", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_TextLine_Start() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_TextLine_Start", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_TextLine_Type() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_TextLine_Type", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' TransformCopy has only a Start key in this class, with no Choose, Focus or Finish
        ''' property. Code that builds those stage keys from "Prompts_TransformCopy_" gets no
        ''' matching property, unlike the Mirror, Move, Rotate and Scale sets.
        ''' </summary>
        Friend Shared ReadOnly Property Prompts_TransformCopy_Start() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_TransformCopy_Start", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' Cancel1 is its own key, separate from any Cancel key, and must exist in the resources
        ''' under exactly this name.
        ''' </summary>
        Friend Shared ReadOnly Property Prompts_TransformMirror_Cancel1() As System.Drawing.Bitmap
            Get
                ' This class has no plain Prompts_TransformMirror_Cancel key, so the trailing 1
                ' cannot be dropped from the string without losing the only Mirror cancel image.
                Dim obj As Object = ResourceManager.GetObject("Prompts_TransformMirror_Cancel1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' The transform prompts come in parallel sets of Start, Choose, Focus and Finish keys for
        ''' each tool. Each key is looked up on its own, so a missing image in one set affects only
        ''' the property that names it.
        ''' </summary>
        Friend Shared ReadOnly Property Prompts_TransformMirror_Choose() As System.Drawing.Bitmap
            Get
                ' Mirror has a plain Choose key but no Focus key, while Rotate and Scale have
                ' both. A caller that asks for a Focus image after Choose has no Mirror property
                ' to call.
                Dim obj As Object = ResourceManager.GetObject("Prompts_TransformMirror_Choose", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' FinishCopy and FinishMove are separate keys. A caller that picks one according to the
        ''' copy-or-move choice gets Nothing for that branch if its image is absent.
        ''' </summary>
        Friend Shared ReadOnly Property Prompts_TransformMirror_FinishCopy() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_TransformMirror_FinishCopy", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_TransformMirror_FinishMove() As System.Drawing.Bitmap
            Get
                ' FinishMove pairs with FinishCopy above. Mirror, Move, Rotate and Scale each
                ' carry this pair, which makes eight Finish keys in all, each looked up
                ' separately.
                Dim obj As Object = ResourceManager.GetObject("Prompts_TransformMirror_FinishMove", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_TransformMirror_Start() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_TransformMirror_Start", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' Move is the only transform whose choose key has a suffix. It is ChooseCopy, with no
        ''' ChooseMove and no plain Choose, so the key "Prompts_TransformMove_Choose" matches no
        ''' property here.
        ''' </summary>
        Friend Shared ReadOnly Property Prompts_TransformMove_ChooseCopy() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_TransformMove_ChooseCopy", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_TransformMove_FinishCopy() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_TransformMove_FinishCopy", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_TransformMove_FinishMove() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_TransformMove_FinishMove", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' Start keys exist for all five transforms in this class: Copy, Mirror, Move, Rotate and
        ''' Scale. It is the only stage that every transform set shares.
        ''' </summary>
        Friend Shared ReadOnly Property Prompts_TransformMove_Start() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_TransformMove_Start", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_TransformRotate_Choose() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_TransformRotate_Choose", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_TransformRotate_FinishCopy() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_TransformRotate_FinishCopy", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_TransformRotate_FinishMove() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_TransformRotate_FinishMove", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' Rotate and Scale are the two transforms with the full run of Start, Choose, Focus,
        ''' FinishCopy and FinishMove keys. That makes five independent lookups for each.
        ''' </summary>
        Friend Shared ReadOnly Property Prompts_TransformRotate_Focus() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_TransformRotate_Focus", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_TransformRotate_Start() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_TransformRotate_Start", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_TransformScale_Choose() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_TransformScale_Choose", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_TransformScale_FinishCopy() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_TransformScale_FinishCopy", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_TransformScale_FinishMove() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_TransformScale_FinishMove", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' Scale_Focus mirrors Rotate_Focus. The two keys differ only in the tool name, so copying
        ''' a line from one set to the other without editing the string silently returns the wrong
        ''' tool's image.
        ''' </summary>
        Friend Shared ReadOnly Property Prompts_TransformScale_Focus() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_TransformScale_Focus", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_TransformScale_Start() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_TransformScale_Start", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' Prompts_Triangle_Cancel and Prompts_Triangle_Cancel1 are two distinct resources.
        ''' Removing either affects only its own property.
        ''' </summary>
        Friend Shared ReadOnly Property Prompts_Triangle_Cancel() As System.Drawing.Bitmap
            Get
                ' The Triangle set has five keys: Start, Choose, Finish, Cancel and Cancel1. Its
                ' Start and Finish share stage names with the Square set, but their keys carry the
                ' Triangle prefix and are looked up separately.
                Dim obj As Object = ResourceManager.GetObject("Prompts_Triangle_Cancel", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_Triangle_Cancel1() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_Triangle_Cancel1", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_Triangle_Choose() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_Triangle_Choose", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_Triangle_Finish() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_Triangle_Finish", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_Triangle_Start() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Prompts_Triangle_Start", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_UserSocket_Start() As System.Drawing.Bitmap
            Get
                ' Only a Start key exists for UserSocket. No other stage name with the
                ' "Prompts_UserSocket_" prefix has a property here.
                Dim obj As Object = ResourceManager.GetObject("Prompts_UserSocket_Start", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Prompts_Vertical_Scroll() As System.Drawing.Bitmap
            Get
                ' The key contains two underscores, "Prompts_Vertical_Scroll". It shares the word
                ' Vertical with Prompts_Tally2_Vertical, but the two are unrelated lookups.
                Dim obj As Object = ResourceManager.GetObject("Prompts_Vertical_Scroll", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' The Protect images are read by the same culture-aware lookup as the others. A
        ''' culture-specific resource file can therefore replace an icon for one culture only.
        ''' </summary>
        Friend Shared ReadOnly Property ProtectColour_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ProtectColour_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' All five Protect keys end in _16, and none of them has any other suffix. A caller that
        ''' wants a Protect image under a different suffix has no property to use.
        ''' </summary>
        Friend Shared ReadOnly Property ProtectCreateWithin_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ProtectCreateWithin_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ProtectMove_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ProtectMove_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ProtectResize_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ProtectResize_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' ProtectText_16 is separate from the TextStyle and alignment images further down. The
        ''' shared word Text does not link their resources.
        ''' </summary>
        Friend Shared ReadOnly Property ProtectText_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ProtectText_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' RAINBOW is written in capitals, and because the key match is case-sensitive it must stay
        ''' that way in the resource file.
        ''' </summary>
        Friend Shared ReadOnly Property RAINBOW() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RAINBOW", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' RedCross has no size suffix, so only one version of it exists here. Callers that draw it
        ''' in several places all receive the same stored image.
        ''' </summary>
        Friend Shared ReadOnly Property RedCross() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RedCross", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' The RoundButton, RoundButtonHover and RoundButtonSelect families each have _32, _38,
        ''' _48, _80 and _256 keys. A caller that builds a key family from a suffix relies on every
        ''' member existing for that suffix.
        ''' </summary>
        Friend Shared ReadOnly Property RoundButton_256() As System.Drawing.Bitmap
            Get
                ' The suffixes follow textual order, so _256 comes before _32 because the
                ' character 2 sorts before 3. The rest follow as _38, _48 and _80, and the Hover,
                ' NoUser and Select families repeat that order.
                Dim obj As Object = ResourceManager.GetObject("RoundButton_256", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RoundButton_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RoundButton_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RoundButton_38() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RoundButton_38", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RoundButton_48() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RoundButton_48", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RoundButton_80() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RoundButton_80", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' Hover and Select use the same five suffixes as RoundButton. Drawing three states at one
        ''' suffix takes three separate lookups, for example RoundButton_48, RoundButtonHover_48 and
        ''' RoundButtonSelect_48.
        ''' </summary>
        Friend Shared ReadOnly Property RoundButtonHover_256() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RoundButtonHover_256", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RoundButtonHover_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RoundButtonHover_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RoundButtonHover_38() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RoundButtonHover_38", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RoundButtonHover_48() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RoundButtonHover_48", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RoundButtonHover_80() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RoundButtonHover_80", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' RoundButtonNoUser has an unsuffixed key and _38, _48, _80 and _256 keys, but no _32 key
        ''' in this class. Code that assumes the same suffix set as RoundButton will find no
        ''' property for NoUser at that suffix.
        ''' </summary>
        Friend Shared ReadOnly Property RoundButtonNoUser() As System.Drawing.Bitmap
            Get
                ' Among the round-button families, only NoUser has an unsuffixed key. Code that
                ' falls back to a name without a suffix finds a property only for NoUser, not for
                ' RoundButton, RoundButtonHover or RoundButtonSelect.
                Dim obj As Object = ResourceManager.GetObject("RoundButtonNoUser", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RoundButtonNoUser_256() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RoundButtonNoUser_256", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RoundButtonNoUser_38() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RoundButtonNoUser_38", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RoundButtonNoUser_48() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RoundButtonNoUser_48", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RoundButtonNoUser_80() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RoundButtonNoUser_80", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RoundButtonSelect_256() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RoundButtonSelect_256", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RoundButtonSelect_32() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RoundButtonSelect_32", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RoundButtonSelect_38() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RoundButtonSelect_38", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RoundButtonSelect_48() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RoundButtonSelect_48", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property RoundButtonSelect_80() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("RoundButtonSelect_80", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' SelectToggle and ShapeSnap each have an unsuffixed key alongside their suffixed keys.
        ''' These are separate images, and one is not derived from another.
        ''' </summary>
        Friend Shared ReadOnly Property SelectToggle() As System.Drawing.Bitmap
            Get
                ' SelectToggle has _48 and _64 keys but no _16, while ShapeSnap below has _16, _48
                ' and _64. A caller that picks one suffix for both images finds no SelectToggle
                ' property at _16.
                Dim obj As Object = ResourceManager.GetObject("SelectToggle", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SelectToggle_48() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SelectToggle_48", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SelectToggle_64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SelectToggle_64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShapeSnap() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ShapeSnap", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' Apart from the five Protect images, ShapeSnap_16 is the only key in this class with the
        ''' _16 suffix.
        ''' </summary>
        Friend Shared ReadOnly Property ShapeSnap_16() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ShapeSnap_16", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShapeSnap_48() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ShapeSnap_48", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property ShapeSnap_64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("ShapeSnap_64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' These two socket images are independent keys, so replacing one leaves the other
        ''' unchanged.
        ''' </summary>
        Friend Shared ReadOnly Property SocketAutoVector_20() As System.Drawing.Bitmap
            Get
                ' The _20 suffix appears only on these two socket keys in this class, so no other
                ' image shares their suffix.
                Dim obj As Object = ResourceManager.GetObject("SocketAutoVector_20", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property SocketFixedVector_20() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("SocketFixedVector_20", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' The Start_ images are looked up with the same resourceCulture as the prompts. A
        ''' culture-specific resource set changes these together with every other image that it
        ''' overrides.
        ''' </summary>
        Friend Shared ReadOnly Property Start_Create_Custom() As System.Drawing.Bitmap
            Get
                ' The three Start_Create_ keys (Custom, FromFile, Standard) are separate images.
                ' None falls back to another: each one that is missing yields Nothing on its own.
                Dim obj As Object = ResourceManager.GetObject("Start_Create_Custom", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Start_Create_FromFile() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Start_Create_FromFile", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Start_Create_Standard() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Start_Create_Standard", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' MoveDown and MoveUp are looked up independently. If one resource is missing, a pair of
        ''' buttons can show one image and not the other.
        ''' </summary>
        Friend Shared ReadOnly Property Start_MoveDown() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Start_MoveDown", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Start_MoveUp() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Start_MoveUp", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' Start_Undelete shares the Start_ prefix but has no counterpart key, unlike the MoveUp
        ''' and MoveDown pair above it.
        ''' </summary>
        Friend Shared ReadOnly Property Start_Undelete() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Start_Undelete", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' TabBackwards and TabForwards are separate from the Tabs_ images that follow. They are
        ''' named without the underscore, and each name must match its resource exactly.
        ''' </summary>
        Friend Shared ReadOnly Property TabBackwards() As System.Drawing.Bitmap
            Get
                ' TabBackwards and TabForwards share their endings with TextBackwards and
                ' TextForwards further down. The Tab or Text prefix decides which resource is
                ' returned, so mixing them up draws the wrong image without any error.
                Dim obj As Object = ResourceManager.GetObject("TabBackwards", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TabForwards() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TabForwards", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' Each Tabs_ image has a Selected counterpart under its own key, for example Tabs_Left
        ''' with Tabs_LeftSelected. A caller that switches between the two by state needs both
        ''' resources, or one state draws Nothing.
        ''' </summary>
        Friend Shared ReadOnly Property Tabs_Centre() As System.Drawing.Bitmap
            Get
                ' Centre is spelled with -re, matching the resource name, so a key written as
                ' "Tabs_Center" matches nothing and yields Nothing. The same spelling applies to
                ' Tabs_PaletteCentre and TextCentre.
                Dim obj As Object = ResourceManager.GetObject("Tabs_Centre", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Tabs_CentreSelected() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tabs_CentreSelected", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' Tabs_Close and Tabs_CloseHover are a state pair like the Selected pairs. Both keys are
        ''' looked up independently.
        ''' </summary>
        Friend Shared ReadOnly Property Tabs_Close() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tabs_Close", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' Here Hover is the final part of the Close key. In the round-button keys it comes before
        ''' the size suffix instead, so one naming rule cannot produce both kinds of key.
        ''' </summary>
        Friend Shared ReadOnly Property Tabs_CloseHover() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tabs_CloseHover", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Tabs_Left() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tabs_Left", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Tabs_LeftSelected() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tabs_LeftSelected", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' The Palette tab images mirror the plain Left, Centre and Right tab set under separate
        ''' keys. Changing a plain tab image does not change its Palette counterpart.
        ''' </summary>
        Friend Shared ReadOnly Property Tabs_PaletteCentre() As System.Drawing.Bitmap
            Get
                ' The Palette set has six keys, Left, Centre and Right each with a Selected form,
                ' and they match the six plain position keys one for one. Drawing all three
                ' positions in both states reads six resources.
                Dim obj As Object = ResourceManager.GetObject("Tabs_PaletteCentre", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Tabs_PaletteCentreSelected() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tabs_PaletteCentreSelected", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Tabs_PaletteLeft() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tabs_PaletteLeft", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Tabs_PaletteLeftSelected() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tabs_PaletteLeftSelected", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Tabs_PaletteRight() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tabs_PaletteRight", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Tabs_PaletteRightSelected() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tabs_PaletteRightSelected", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property Tabs_Right() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tabs_Right", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' Besides the six position keys, the plain set also has Tabs_Close and Tabs_CloseHover,
        ''' which the Palette set lacks. A close button on a palette tab therefore has no
        ''' Palette-specific image in this class.
        ''' </summary>
        Friend Shared ReadOnly Property Tabs_RightSelected() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("Tabs_RightSelected", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' The _64 suffix also appears on SelectToggle_64 and ShapeSnap_64. It is part of each
        ''' key's literal text, and nothing in this class relates these keys to one another.
        ''' </summary>
        Friend Shared ReadOnly Property TallyDiagonal_64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TallyDiagonal_64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TallyVertical_64() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TallyVertical_64", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' The text images are independent keys for alignment and sizing. Horizontal (TextLeft,
        ''' TextCentre, TextRight) and vertical (TextTop, TextMiddle, TextBottom) alignments use
        ''' separate resources, even where the pictures might look alike.
        ''' </summary>
        Friend Shared ReadOnly Property TextBackwards() As System.Drawing.Bitmap
            Get
                ' TextBackwards pairs with TextForwards, and TextLarger pairs with TextSmaller.
                ' Each member of a pair is its own lookup, so one can be present while the other
                ' returns Nothing.
                Dim obj As Object = ResourceManager.GetObject("TextBackwards", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TextBottom() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TextBottom", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TextCentre() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TextCentre", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TextForwards() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TextForwards", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TextLarger() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TextLarger", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TextLeft() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TextLeft", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TextMiddle() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TextMiddle", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TextRight() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TextRight", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TextSmaller() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TextSmaller", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' TextStyle has no paired key in this class, unlike the direction, size and alignment
        ''' images around it.
        ''' </summary>
        Friend Shared ReadOnly Property TextStyle() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TextStyle", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        Friend Shared ReadOnly Property TextTop() As System.Drawing.Bitmap
            Get
                Dim obj As Object = ResourceManager.GetObject("TextTop", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
        
        ''' <summary>
        ''' ThreeDefaultActive is returned exactly like the images above it. If it is missing,
        ''' callers get Nothing, and if it is stored as a non-Bitmap resource, the cast throws.
        ''' </summary>
        Friend Shared ReadOnly Property ThreeDefaultActive() As System.Drawing.Bitmap
            Get
                ' The whole name, without any suffix, is the key. This class has no other key that
                ' starts with ThreeDefault, so this property is the only way to reach that image.
                Dim obj As Object = ResourceManager.GetObject("ThreeDefaultActive", resourceCulture)
                Return CType(obj,System.Drawing.Bitmap)
            End Get
        End Property
    End Class
End Namespace
