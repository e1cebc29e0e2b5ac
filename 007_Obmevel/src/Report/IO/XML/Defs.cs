/*
 * Holds two parallel keyword tables for the report XML format. Names gives the spelling of each
 * element, attribute or value keyword: lower case, with underscores between words. Symbols gives
 * integer codes under the same member names. A3 is 1, and each other code except Relative is built
 * from the constant above it plus an offset, so the order of declaration fixes the numbers. Every
 * member is const, so code compiled against these classes carries the values in its own output and
 * must be rebuilt to see a change.
 */
namespace Obmevel.Report.IO.XML
{
  using System;

  /// <summary>
  /// Has no members of its own; the tables are reached as Defs.Names and Defs.Symbols. Inside
  /// Obmevel.Report.IO.XML the bare name Defs means this class, which is why Utils writes
  /// Obmevel.Utils.Defs in full to reach its colour tables.
  /// </summary>
  public class Defs
  {
    /// <summary>
    /// Holds the text spellings. Each string is the member name split at its capital letters,
    /// lower-cased and joined with underscores: PageOrientation becomes "page_orientation".
    /// Acronyms and a few fixed tokens stay whole, as listed below. Changing a string changes the
    /// text produced or matched wherever that constant is used.
    /// </summary>
    public class Names
    {
      /// <summary>
      /// The paper-size keywords keep the letter and the digit together as one token: "a3", "a4"
      /// and "a5", with no underscore before the digit.
      /// </summary>
      public const string A3                      = "a3";
      public const string A4                      = "a4";
      public const string A5                      = "a5";
      public const string Add                     = "add";
      /// <summary>
      /// Each capital letter starts a new part, so the three words give "add_to_index".
      /// </summary>
      public const string AddToIndex              = "add_to_index";
      /// <summary>
      /// Unicode counts as one word because only its first letter is a capital, so this gives
      /// "add_unicode_map".
      /// </summary>
      public const string AddUnicodeMap           = "add_unicode_map";
      public const string Align                   = "align";
      public const string All                     = "all";
      public const string Alpha                   = "alpha";
      public const string Alphabet                = "alphabet";
      public const string Angle                   = "angle";
      public const string Arc                     = "arc";
      public const string Asterisk                = "asterisk";
      public const string Author                  = "author";
      public const string AuthorType              = "author_type";
      public const string Auto                    = "auto";
      public const string Background              = "background";
      public const string Band                    = "band";
      public const string Bevel                   = "bevel";
      /// <summary>
      /// BigLetters and BigRoman become "big_letters" and "big_roman"; SmallLetters and SmallRoman
      /// further down follow the same pattern.
      /// </summary>
      public const string BigLetters              = "big_letters";
      public const string BigRoman                = "big_roman";
      public const string BlackCircle             = "black_circle";
      public const string BlackSquare             = "black_square";
      /// <summary>
      /// Body comes before Block here, while Symbols lists the two the other way round. The order
      /// matters only to the integer codes there, not to these strings.
      /// </summary>
      public const string Body                    = "body";
      public const string Block                   = "block";
      public const string Bold                    = "bold";
      public const string Bookmarks               = "bookmarks";
      public const string Border                  = "border";
      public const string Borders                 = "borders";
      public const string Bottom                  = "bottom";
      public const string Brush                   = "brush";
      public const string Bullets                 = "bullets";
      /// <summary>
      /// An all-capital acronym is lower-cased whole instead of split per letter, so BW is "bw",
      /// not "b_w". CCITT, EMF, JPG, PDF, RGB, TOC and WMF follow the same rule.
      /// </summary>
      public const string BW                      = "bw";
      public const string Canvas                  = "canvas";
      public const string Cap                     = "cap";
      public const string Caption                 = "caption";
      public const string Category                = "category";
      public const string CCITT                   = "ccitt";
      /// <summary>
      /// Cell, Column, Item and Page each head a family that shares the Background, Borders,
      /// Paddings and Spacings suffixes. For example this gives "cell_background" and
      /// "column_spacings".
      /// </summary>
      public const string Cell                    = "cell";
      public const string CellBackground          = "cell_background";
      public const string CellBorders             = "cell_borders";
      public const string CellColor               = "cell_color";
      public const string CellPaddings            = "cell_paddings";
      public const string CellSpacings            = "cell_spacings";
      /// <summary>
      /// CenterWindow splits into "center_window"; the plain Center keyword above it is "center".
      /// </summary>
      public const string Center                  = "center";
      public const string CenterWindow            = "center_window";
      public const string Chord                   = "chord";
      public const string Clearance               = "clearance";
      public const string Close                   = "close";
      public const string Char                    = "char";
      public const string Color                   = "color";
      /// <summary>
      /// An abbreviated word still splits, so ColSpan is "col_span", matching the "row_span" of
      /// RowSpan further down.
      /// </summary>
      public const string ColSpan                 = "col_span";
      public const string Column                  = "column";
      public const string ColumnBackground        = "column_background";
      public const string ColumnBorders           = "column_borders";
      public const string ColumnBreak             = "column_break";
      public const string ColumnColor             = "column_color";
      public const string ColumnPaddings          = "column_paddings";
      public const string ColumnSpacings          = "column_spacings";
      public const string Comments                = "comments";
      public const string Company                 = "company";
      public const string Compress                = "compress";
      public const string Compressor              = "compressor";
      public const string Container               = "container";
      public const string Continue                = "continue";
      public const string Converter               = "converter";
      public const string Copy                    = "copy";
      public const string Copyright               = "copyright";
      public const string Corner                  = "corner";
      public const string Corners                 = "corners";
      public const string Created                 = "created";
      public const string Creator                 = "creator";
      public const string Curve                   = "curve";
      public const string Custom                  = "custom";
      public const string Dash                    = "dash";
      public const string DashDot                 = "dash_dot";
      /// <summary>
      /// This is three parts, "dash_dot_dot"; Dash and DashDot are the shorter "dash" and
      /// "dash_dot".
      /// </summary>
      public const string DashDotDot              = "dash_dot_dot";
      public const string Data                    = "data";
      /// <summary>
      /// Inside Names this constant hides the System.DateTime type. Because the System constant
      /// below also hides the namespace, code in this class reaches the type only as
      /// global::System.DateTime.
      /// </summary>
      public const string DateTime                = "date_time";
      /// <summary>
      /// Likewise hides System.Decimal for code inside this class; the keyword decimal is
      /// unaffected.
      /// </summary>
      public const string Decimal                 = "decimal";
      public const string Decoration              = "decoration";
      public const string Default                 = "default";
      public const string Dot                     = "dot";
      public const string Duplicate               = "duplicate";
      public const string Eh                      = "eh";
      public const string Ellipse                 = "ellipse";
      /// <summary>
      /// The three words give "embed_basic_fonts"; EmbedImages gives "embed_images".
      /// </summary>
      public const string EmbedBasicFonts         = "embed_basic_fonts";
      public const string EmbedImages             = "embed_images";
      public const string EMF                     = "emf";
      public const string Encode                  = "encode";
      public const string Encrypt                 = "encrypt";
      public const string Encryptor               = "encryptor";
      public const string End                     = "end";
      public const string EndAngle                = "end_angle";
      public const string EndColor                = "end_color";
      public const string Even                    = "even";
      public const string Ew                      = "ew";
      public const string Executive               = "executive";
      public const string Figure                  = "figure";
      public const string Figures                 = "figures";
      /// <summary>
      /// The two words split into "file_name", with no single-word form.
      /// </summary>
      public const string FileName                = "file_name";
      public const string Fill                    = "fill";
      public const string First                   = "first";
      public const string FirstLetter             = "first_letter";
      public const string FitWindow               = "fit_window";
      public const string Flat                    = "flat";
      /// <summary>
      /// "flate" and "flat" differ only in the last letter. An exact comparison tells them apart,
      /// but a test for the prefix "flat" would also match "flate".
      /// </summary>
      public const string Flate                   = "flate";
      public const string Flow                    = "flow";
      public const string Folio                   = "folio";
      public const string Font                    = "font";
      public const string Footer                  = "footer";
      public const string Format                  = "format";
      public const string Frame                   = "frame";
      public const string Glyph                   = "glyph";
      public const string Grey                    = "grey";
      public const string Grid                    = "grid";
      public const string Group                   = "group";
      /// <summary>
      /// H1 to H9 are nine keywords, each a letter and a digit with no separator: "h1" through
      /// "h9".
      /// </summary>
      public const string H1                      = "h1";
      public const string H2                      = "h2";
      public const string H3                      = "h3";
      public const string H4                      = "h4";
      public const string H5                      = "h5";
      public const string H6                      = "h6";
      public const string H7                      = "h7";
      public const string H8                      = "h8";
      public const string H9                      = "h9";
      public const string Header                  = "header";
      public const string Heading                 = "heading";
      public const string Height                  = "height";
      /// <summary>
      /// Menubar and Toolbar count as single words, giving "hide_menubar" and "hide_toolbar";
      /// HideWindowUI below gives "hide_window_ui".
      /// </summary>
      public const string HideMenubar             = "hide_menubar";
      public const string HideToolbar             = "hide_toolbar";
      public const string HideWindowUI            = "hide_window_ui";
      public const string High                    = "high";
      public const string Horizontal              = "horizontal";
      /// <summary>
      /// The exception to the split rule: the capital R starts no new part, so the string is
      /// "href".
      /// </summary>
      public const string HRef                    = "href";
      public const string Image                   = "image";
      public const string Indent                  = "indent";
      public const string Indents                 = "indents";
      public const string Index                   = "index";
      public const string Info                    = "info";
      public const string Interval                = "interval";
      public const string Italic                  = "italic";
      public const string Item                    = "item";
      public const string ItemBackground          = "item_background";
      public const string ItemBorders             = "item_borders";
      public const string ItemPaddings            = "item_paddings";
      public const string ItemSpacings            = "item_spacings";
      public const string Join                    = "join";
      public const string JPG                     = "jpg";
      public const string Justify                 = "justify";
      /// <summary>
      /// These three share the "keep_" prefix: "keep_ratio", "keep_solid" and "keep_with_next".
      /// </summary>
      public const string KeepRatio               = "keep_ratio";
      public const string KeepSolid               = "keep_solid";
      public const string KeepWithNext            = "keep_with_next";
      public const string Keywords                = "keywords";
      public const string Label                   = "label";
      public const string Landscape               = "landscape";
      public const string Layout                  = "layout";
      /// <summary>
      /// Leader comes before Ledger here; Symbols orders these two the other way round.
      /// </summary>
      public const string Leader                  = "leader";
      public const string Ledger                  = "ledger";
      public const string Left                    = "left";
      /// <summary>
      /// The corner keywords join a side and an edge: "left_bottom" and "left_top", with
      /// "right_bottom" and "right_top" further down.
      /// </summary>
      public const string LeftBottom              = "left_bottom";
      public const string LeftTop                 = "left_top";
      public const string Legal                   = "legal";
      public const string Letter                  = "letter";
      public const string Level                   = "level";
      public const string Line                    = "line";
      /// <summary>
      /// The two words give "linear_gradient"; LineNumbering below gives "line_numbering".
      /// </summary>
      public const string LinearGradient          = "linear_gradient";
      public const string LineNumbering           = "line_numbering";
      public const string Lines                   = "lines";
      public const string Link                    = "link";
      public const string List                    = "list";
      public const string Local                   = "local";
      public const string Low                     = "low";
      public const string Manager                 = "manager";
      public const string MasterRange             = "master_range";
      public const string Medium                  = "medium";
      public const string MergeCode               = "merge_code";
      public const string Metadata                = "metadata";
      public const string Middle                  = "middle";
      public const string MirrorMode              = "mirror_mode";
      public const string Miter                   = "miter";
      /// <summary>
      /// Becomes "miter_limit", a separate keyword from the plain "miter" above it.
      /// </summary>
      public const string MiterLimit              = "miter_limit";
      public const string Modified                = "modified";
      public const string Modify                  = "modify";
      public const string Move                    = "move";
      public const string Name                    = "name";
      public const string Node                    = "node";
      public const string None                    = "none";
      public const string Normal                  = "normal";
      public const string Odd                     = "odd";
      public const string Offset                  = "offset";
      /// <summary>
      /// A trailing axis letter becomes its own part, so OffsetX is "offset_x" and OffsetY is
      /// "offset_y".
      /// </summary>
      public const string OffsetX                 = "offset_x";
      public const string OffsetY                 = "offset_y";
      public const string Opened                  = "opened";
      public const string Options                 = "options";
      public const string Owner                   = "owner";
      public const string Paddings                = "paddings";
      public const string Page                    = "page";
      /// <summary>
      /// The Page family holds eleven keywords after "page" itself, from "page_borders" through
      /// "page_width".
      /// </summary>
      public const string PageBorders             = "page_borders";
      public const string PageBreak               = "page_break";
      public const string PageBackground          = "page_background";
      public const string PageHeight              = "page_height";
      public const string PageNumber              = "page_number";
      public const string PageNumbering           = "page_numbering";
      public const string PageOrientation         = "page_orientation";
      public const string PagePaddings            = "page_paddings";
      public const string PageSize                = "page_size";
      public const string PageSpacings            = "page_spacings";
      public const string PageWidth               = "page_width";
      /// <summary>
      /// The paper keywords partly mirror the page ones: "paper_height", "paper_orientation",
      /// "paper_size" and "paper_width", plus "paper_alignment".
      /// </summary>
      public const string PaperAlignment          = "paper_alignment";
      public const string PaperHeight             = "paper_height";
      public const string PaperOrientation        = "paper_orientation";
      public const string PaperSize               = "paper_size";
      public const string PaperWidth              = "paper_width";
      public const string Path                    = "path";
      public const string Pattern                 = "pattern";
      public const string Patterns                = "patterns";
      public const string PDF                     = "pdf";
      public const string Pen                     = "pen";
      public const string Permissions             = "permissions";
      public const string Pie                     = "pie";
      public const string Point                   = "point";
      public const string Points                  = "points";
      public const string Polyline                = "polyline";
      public const string Portrait                = "portrait";
      public const string Position                = "position";
      public const string Preferences             = "preferences";
      public const string Print                   = "print";
      public const string Printing                = "printing";
      public const string Producer                = "producer";
      public const string Quality                 = "quality";
      public const string Quarto                  = "quarto";
      public const string Radius                  = "radius";
      public const string Range                   = "range";
      public const string Rasterizer              = "rasterizer";
      public const string Rear                    = "rear";
      public const string Rectangle               = "rectangle";
      public const string Reference               = "reference";
      public const string Relative                = "relative";
      public const string Repeat                  = "repeat";
      public const string Report                  = "report";
      public const string Resources               = "resources";
      public const string RGB                     = "rgb";
      public const string Right                   = "right";
      public const string RightBottom             = "right_bottom";
      public const string RightTop                = "right_top";
      public const string Root                    = "root";
      /// <summary>
      /// RotationAngle and RotationBase give "rotation_angle" and "rotation_base".
      /// </summary>
      public const string RotationAngle           = "rotation_angle";
      public const string RotationBase            = "rotation_base";
      public const string Round                   = "round";
      /// <summary>
      /// Becomes "round_rect"; the shorter Round keyword above it is "round".
      /// </summary>
      public const string RoundRect               = "round_rect";
      public const string Row                     = "row";
      public const string RowBreak                = "row_break";
      public const string RowSpacings             = "row_spacings";
      public const string RowSpan                 = "row_span";
      public const string Rule                    = "rule";
      public const string Section                 = "section";
      public const string Sections                = "sections";
      public const string Shape                   = "shape";
      public const string ShowCreator             = "show_creator";
      public const string ShowLeader              = "show_leader";
      public const string ShowPageNumbers         = "show_page_numbers";
      public const string Size                    = "size";
      public const string SkipFirst               = "skip_first";
      public const string SmallLetters            = "small_letters";
      public const string SmallRoman              = "small_roman";      
      public const string Solid                   = "solid";
      public const string Source                  = "source";
      public const string Spacings                = "spacings";
      public const string Square                  = "square";
      public const string Start                   = "start";
      public const string StartAngle              = "start_angle";
      public const string StartColor              = "start_color";
      /// <summary>
      /// StartNumber gives "start_number", alongside "start_angle" and "start_color" for the other
      /// Start keywords.
      /// </summary>
      public const string StartNumber             = "start_number";
      public const string Statement               = "statement";
      public const string Stationery              = "stationery";
      public const string Stop                    = "stop";
      public const string Stream                  = "stream";
      public const string Stretcher               = "stretcher";
      public const string Strikeout               = "strikeout";
      public const string Stroke                  = "stroke";
      public const string Style                   = "style";
      public const string Styles                  = "styles";
      public const string Subject                 = "subject";
      public const string SubsetFonts             = "subset_fonts";
      public const string Subscript               = "subscript";
      public const string Superscript             = "superscript";
      /// <summary>
      /// Inside Names this constant hides the System namespace, so any framework type named in this
      /// class needs the global:: prefix.
      /// </summary>
      public const string System                  = "system";
      public const string Tab                     = "tab";
      public const string Table                   = "table";
      public const string Tabloid                 = "tabloid";
      public const string Target                  = "target";
      public const string Template                = "template";
      public const string Text                    = "text";
      public const string Tight                   = "tight";
      public const string Title                   = "title";
      public const string TOC                     = "toc";
      public const string Top                     = "top";
      /// <summary>
      /// The two words give "transparent_color".
      /// </summary>
      public const string TransparentColor        = "transparent_color";
      public const string Tree                    = "tree";
      public const string Type                    = "type";
      public const string Underline               = "underline";
      public const string User                    = "user";
      /// <summary>
      /// Written as one word, "valign", next to the plain Align keyword "align".
      /// </summary>
      public const string VAlign                  = "valign";
      public const string Value                   = "value";
      public const string Vertical                = "vertical";
      public const string Viewer                  = "viewer";
      public const string Visible                 = "visible";
      /// <summary>
      /// WhiteCircle and WhiteSquare give "white_circle" and "white_square"; the black forms above
      /// are "black_circle" and "black_square".
      /// </summary>
      public const string WhiteCircle             = "white_circle";
      public const string WhiteSquare             = "white_square";
      public const string Width                   = "width";
      public const string WMF                     = "wmf";
      public const string Word                    = "word";
      /// <summary>
      /// The coordinate keywords are single letters, with numbered forms "x1" to "x3" and "y1" to
      /// "y3".
      /// </summary>
      public const string X                       = "x";
      public const string X1                      = "x1";
      public const string X2                      = "x2";
      public const string X3                      = "x3";
      public const string Y                       = "y";
      public const string Y1                      = "y1";
      public const string Y2                      = "y2";
      public const string Y3                      = "y3";
    }

    /// <summary>
    /// Holds integer codes under the same member names as Names. Each line builds on the constant
    /// declared just above it, so the codes follow the order of declaration. Inserting, removing or
    /// reordering a member here renumbers every chained member after it.
    /// </summary>
    public class Symbols
    {
      /// <summary>
      /// The chain starts at 1, so no constant in this class has the value 0.
      /// </summary>
      public const int A3                      = 1;
      public const int A4                      = A3 + 1;
      public const int A5                      = A4 + 1;
      /// <summary>
      /// Add is A5 + 1, which is 3 + 1 = 4.
      /// </summary>
      public const int Add                     = A5 + 1;
      public const int AddToIndex              = Add + 1;
      public const int AddUnicodeMap           = AddToIndex + 1;
      public const int Align                   = AddUnicodeMap + 1;
      public const int All                     = Align + 1;
      public const int Alpha                   = All + 1;
      public const int Alphabet                = Alpha + 1;
      public const int Angle                   = Alphabet + 1;
      public const int Arc                     = Angle + 1;
      public const int Asterisk                = Arc + 1;
      /// <summary>
      /// Author is Asterisk + 1, which is 14, and AuthorType is 15.
      /// </summary>
      public const int Author                  = Asterisk + 1;
      public const int AuthorType              = Author + 1;
      public const int Auto                    = AuthorType + 1;
      public const int Background              = Auto + 1;
      public const int Band                    = Background + 1;
      public const int Bevel                   = Band + 1;
      public const int BigLetters              = Bevel + 1;
      public const int BigRoman                = BigLetters + 1;
      public const int BlackCircle             = BigRoman + 1;
      public const int BlackSquare             = BlackCircle + 1;
      /// <summary>
      /// Block is declared before Body here, so Block is 24 and Body is 25.
      /// </summary>
      public const int Block                   = BlackSquare + 1;
      public const int Body                    = Block + 1;
      public const int Bold                    = Body + 1;
      public const int Bookmarks               = Bold + 1;
      public const int Border                  = Bookmarks + 1;
      public const int Borders                 = Border + 1;
      public const int Bottom                  = Borders + 1;
      public const int Brush                   = Bottom + 1;
      public const int Bullets                 = Brush + 1;
      /// <summary>
      /// BW is Bullets + 1, which is 33.
      /// </summary>
      public const int BW                      = Bullets + 1;
      public const int Canvas                  = BW + 1;
      public const int Cap                     = Canvas + 1;
      public const int Caption                 = Cap + 1;
      public const int Category                = Caption + 1;
      public const int CCITT                   = Category + 1;
      /// <summary>
      /// Cell is 39, and its Background, Borders, Color, Paddings and Spacings follow as 40 to 44.
      /// </summary>
      public const int Cell                    = CCITT + 1;
      public const int CellBackground          = Cell + 1;
      public const int CellBorders             = CellBackground + 1;
      public const int CellColor               = CellBorders + 1;
      public const int CellPaddings            = CellColor + 1;
      public const int CellSpacings            = CellPaddings + 1;
      public const int Center                  = CellSpacings + 1;
      public const int CenterWindow            = Center + 1;
      public const int Chord                   = CenterWindow + 1;
      public const int Clearance               = Chord + 1;
      public const int Close                   = Clearance + 1;
      public const int Char                    = Close + 1;
      public const int Color                   = Char + 1;
      /// <summary>
      /// ColSpan is 52, and Column is 53. The Column family, from ColumnBackground to
      /// ColumnSpacings, takes 54 to 59.
      /// </summary>
      public const int ColSpan                 = Color + 1;
      public const int Column                  = ColSpan + 1;
      public const int ColumnBackground        = Column + 1;
      public const int ColumnBorders           = ColumnBackground + 1;
      public const int ColumnBreak             = ColumnBorders + 1;
      public const int ColumnColor             = ColumnBreak + 1;
      public const int ColumnPaddings          = ColumnColor + 1;
      public const int ColumnSpacings          = ColumnPaddings + 1;
      public const int Comments                = ColumnSpacings + 1;
      public const int Company                 = Comments + 1;
      public const int Compress                = Company + 1;
      public const int Compressor              = Compress + 1;
      public const int Container               = Compressor + 1;
      public const int Continue                = Container + 1;
      public const int Converter               = Continue + 1;
      public const int Copy                    = Converter + 1;
      public const int Copyright               = Copy + 1;
      public const int Corner                  = Copyright + 1;
      public const int Corners                 = Corner + 1;
      public const int Created                 = Corners + 1;
      public const int Creator                 = Created + 1;
      public const int Curve                   = Creator + 1;
      public const int Custom                  = Curve + 1;
      public const int Dash                    = Custom + 1;
      public const int DashDot                 = Dash + 1;
      public const int DashDotDot              = DashDot + 1;
      public const int Data                    = DashDotDot + 1;
      /// <summary>
      /// DateTime + 1 on the next line adds to this constant (79), not to the type. DateTime and
      /// Decimal (80) hide the System types of the same names for code in this class.
      /// </summary>
      public const int DateTime                = Data + 1;
      public const int Decimal                 = DateTime + 1;
      public const int Decoration              = Decimal + 1;
      public const int Default                 = Decoration + 1;
      public const int Dot                     = Default + 1;
      public const int Duplicate               = Dot + 1;
      public const int Eh                      = Duplicate + 1;
      public const int Ellipse                 = Eh + 1;
      /// <summary>
      /// EmbedBasicFonts is 87, EmbedImages is 88 and EMF is 89.
      /// </summary>
      public const int EmbedBasicFonts         = Ellipse + 1;
      public const int EmbedImages             = EmbedBasicFonts + 1;
      public const int EMF                     = EmbedImages + 1;
      public const int Encode                  = EMF + 1;
      public const int Encrypt                 = Encode + 1;
      public const int Encryptor               = Encrypt + 1;
      public const int End                     = Encryptor + 1;
      public const int EndAngle                = End + 1;
      public const int EndColor                = EndAngle + 1;
      public const int Even                    = EndColor + 1;
      public const int Ew                      = Even + 1;
      public const int Executive               = Ew + 1;
      public const int Figure                  = Executive + 1;
      public const int Figures                 = Figure + 1;
      public const int FileName                = Figures + 1;
      public const int Fill                    = FileName + 1;
      public const int First                   = Fill + 1;
      public const int FirstLetter             = First + 1;
      public const int FitWindow               = FirstLetter + 1;
      public const int Flat                    = FitWindow + 1;
      public const int Flate                   = Flat + 1;
      public const int Flow                    = Flate + 1;
      public const int Folio                   = Flow + 1;
      /// <summary>
      /// Font is Folio + 1, which is 110, and Footer is 111.
      /// </summary>
      public const int Font                    = Folio + 1;
      public const int Footer                  = Font + 1;
      public const int Format                  = Footer + 1;
      public const int Frame                   = Format + 1;
      public const int Glyph                   = Frame + 1;
      public const int Grey                    = Glyph + 1;
      public const int Grid                    = Grey + 1;
      public const int Group                   = Grid + 1;
      /// <summary>
      /// H1 is 118, and H1 to H9 run without a break up to 126, so H1 + 2 equals H3, which is 120.
      /// </summary>
      public const int H1                      = Group + 1;
      public const int H2                      = H1 + 1;
      public const int H3                      = H2 + 1;
      public const int H4                      = H3 + 1;
      public const int H5                      = H4 + 1;
      public const int H6                      = H5 + 1;
      public const int H7                      = H6 + 1;
      public const int H8                      = H7 + 1;
      public const int H9                      = H8 + 1;
      /// <summary>
      /// Header is H9 + 1, which is 127, and Heading is 128.
      /// </summary>
      public const int Header                  = H9 + 1;
      public const int Heading                 = Header + 1;
      public const int Height                  = Heading + 1;
      public const int HideMenubar             = Height + 1;
      public const int HideToolbar             = HideMenubar + 1;
      public const int HideWindowUI            = HideToolbar + 1;
      public const int High                    = HideWindowUI + 1;
      public const int Horizontal              = High + 1;
      public const int HRef                    = Horizontal + 1;
      public const int Image                   = HRef + 1;
      public const int Indent                  = Image + 1;
      public const int Indents                 = Indent + 1;
      public const int Index                   = Indents + 1;
      public const int Info                    = Index + 1;
      public const int Interval                = Info + 1;
      public const int Italic                  = Interval + 1;
      /// <summary>
      /// Item is 143, and its Background, Borders, Paddings and Spacings are 144 to 147.
      /// </summary>
      public const int Item                    = Italic + 1;
      public const int ItemBackground          = Item + 1;
      public const int ItemBorders             = ItemBackground + 1;
      public const int ItemPaddings            = ItemBorders + 1;
      public const int ItemSpacings            = ItemPaddings + 1;
      public const int Join                    = ItemSpacings + 1;
      public const int JPG                     = Join + 1;
      public const int Justify                 = JPG + 1;
      public const int KeepRatio               = Justify + 1;
      public const int KeepSolid               = KeepRatio + 1;
      public const int KeepWithNext            = KeepSolid + 1;
      public const int Keywords                = KeepWithNext + 1;
      public const int Label                   = Keywords + 1;
      public const int Landscape               = Label + 1;
      public const int Layout                  = Landscape + 1;
      /// <summary>
      /// Ledger comes before Leader here, so Ledger is 158 and Leader is 159.
      /// </summary>
      public const int Ledger                  = Layout + 1;
      public const int Leader                  = Ledger + 1;
      public const int Left                    = Leader + 1;
      public const int LeftBottom              = Left + 1;
      public const int LeftTop                 = LeftBottom + 1;
      public const int Legal                   = LeftTop + 1;
      public const int Letter                  = Legal + 1;
      public const int Level                   = Letter + 1;
      /// <summary>
      /// Line is 166, and LinearGradient, LineNumbering and Lines follow as 167 to 169.
      /// </summary>
      public const int Line                    = Level + 1;
      public const int LinearGradient          = Line + 1;
      public const int LineNumbering           = LinearGradient + 1;
      public const int Lines                   = LineNumbering + 1;
      public const int Link                    = Lines + 1;
      public const int List                    = Link + 1;
      public const int Local                   = List + 1;
      public const int Low                     = Local + 1;
      public const int Manager                 = Low + 1;
      public const int MasterRange             = Manager + 1;
      public const int Medium                  = MasterRange + 1;
      public const int MergeCode               = Medium + 1;
      public const int Metadata                = MergeCode + 1;
      public const int Middle                  = Metadata + 1;
      public const int MirrorMode              = Middle + 1;
      public const int Miter                   = MirrorMode + 1;
      public const int MiterLimit              = Miter + 1;
      public const int Modified                = MiterLimit + 1;
      public const int Modify                  = Modified + 1;
      public const int Move                    = Modify + 1;
      /// <summary>
      /// Name is Move + 1, which is 186.
      /// </summary>
      public const int Name                    = Move + 1;
      public const int Node                    = Name + 1;
      public const int None                    = Node + 1;
      public const int Normal                  = None + 1;
      public const int Odd                     = Normal + 1;
      public const int Offset                  = Odd + 1;
      public const int OffsetX                 = Offset + 1;
      public const int OffsetY                 = OffsetX + 1;
      public const int Opened                  = OffsetY + 1;
      public const int Options                 = Opened + 1;
      public const int Owner                   = Options + 1;
      public const int Paddings                = Owner + 1;
      /// <summary>
      /// Page is 198. The eleven Page keywords after it run without a break from PageBorders (199)
      /// to PageWidth (209).
      /// </summary>
      public const int Page                    = Paddings + 1;
      public const int PageBorders             = Page + 1;
      public const int PageBreak               = PageBorders + 1;
      public const int PageBackground          = PageBreak + 1;
      public const int PageHeight              = PageBackground + 1;
      public const int PageNumber              = PageHeight + 1;
      public const int PageNumbering           = PageNumber + 1;
      public const int PageOrientation         = PageNumbering + 1;
      public const int PagePaddings            = PageOrientation + 1;
      public const int PageSize                = PagePaddings + 1;
      public const int PageSpacings            = PageSize + 1;
      public const int PageWidth               = PageSpacings + 1;
      public const int PaperAlignment          = PageWidth + 1;
      public const int PaperHeight             = PaperAlignment + 1;
      public const int PaperOrientation        = PaperHeight + 1;
      public const int PaperSize               = PaperOrientation + 1;
      public const int PaperWidth              = PaperSize + 1;
      public const int Path                    = PaperWidth + 1;
      public const int Pattern                 = Path + 1;
      public const int Patterns                = Pattern + 1;
      /// <summary>
      /// PDF is Patterns + 1, which is 218.
      /// </summary>
      public const int PDF                     = Patterns + 1;
      public const int Pen                     = PDF + 1;
      public const int Permissions             = Pen + 1;
      public const int Pie                     = Permissions + 1;
      public const int Point                   = Pie + 1;
      public const int Points                  = Point + 1;
      public const int Polyline                = Points + 1;
      public const int Portrait                = Polyline + 1;
      /// <summary>
      /// Position is Portrait + 1, which is 226.
      /// </summary>
      public const int Position                = Portrait + 1;
      /// <summary>
      /// Built as Position + 2, so Preferences is 228 and no constant has the value 227.
      /// </summary>
      public const int Preferences             = Position + 2;
      public const int Print                   = Preferences + 1;
      public const int Printing                = Print + 1;
      public const int Producer                = Printing + 1;
      public const int Quality                 = Producer + 1;
      public const int Quarto                  = Quality + 1;
      public const int Radius                  = Quarto + 1;
      public const int Range                   = Radius + 1;
      public const int Rasterizer              = Range + 1;
      public const int Rear                    = Rasterizer + 1;
      public const int Rectangle               = Rear + 1;
      public const int Reference               = Rectangle + 1;
      /// <summary>
      /// Relative is the one literal outside the chain. At 500 it is above the highest chained
      /// code, 324 for Y3, so no other constant shares it. Repeat below still continues from
      /// Reference (239), as 240.
      /// </summary>
      public const int Relative                = 500;
      public const int Repeat                  = Reference + 1;
      public const int Report                  = Repeat + 1;
      public const int Resources               = Report + 1;
      public const int RGB                     = Resources + 1;
      public const int Right                   = RGB + 1;
      public const int RightBottom             = Right + 1;
      public const int RightTop                = RightBottom + 1;
      public const int Root                    = RightTop + 1;
      public const int RotationAngle           = Root + 1;
      public const int RotationBase            = RotationAngle + 1;
      public const int Round                   = RotationBase + 1;
      public const int RoundRect               = Round + 1;
      /// <summary>
      /// Row is 252, and RowBreak, RowSpacings and RowSpan follow as 253 to 255.
      /// </summary>
      public const int Row                     = RoundRect + 1;
      public const int RowBreak                = Row + 1;
      public const int RowSpacings             = RowBreak + 1;
      public const int RowSpan                 = RowSpacings + 1;
      public const int Rule                    = RowSpan + 1;
      /// <summary>
      /// Section is Rule + 1, which is 257, and Sections is 258.
      /// </summary>
      public const int Section                 = Rule + 1;
      public const int Sections                = Section + 1;
      public const int Shape                   = Sections + 1;
      public const int ShowCreator             = Shape + 1;
      public const int ShowFooter              = ShowCreator + 1;
      public const int ShowHeader              = ShowFooter + 1;
      public const int ShowLeader              = ShowHeader + 1;
      public const int ShowPageNumbers         = ShowLeader + 1;
      /// <summary>
      /// Size is ShowPageNumbers + 1, which is 265.
      /// </summary>
      public const int Size                    = ShowPageNumbers + 1;
      public const int SkipFirst               = Size + 1;
      public const int SmallLetters            = SkipFirst + 1;
      public const int SmallRoman              = SmallLetters + 1;      
      /// <summary>
      /// Built as SmallRoman + 2. SmallRoman is 268, so Solid is 270 and no constant has the value
      /// 269.
      /// </summary>
      public const int Solid                   = SmallRoman + 2;
      public const int Source                  = Solid + 1;
      public const int Spacings                = Source + 1;
      public const int Square                  = Spacings + 1;
      public const int Start                   = Square + 1;
      public const int StartAngle              = Start + 1;
      public const int StartColor              = StartAngle + 1;
      public const int StartNumber             = StartColor + 1;
      public const int Statement               = StartNumber + 1;
      public const int Stationery              = Statement + 1;
      public const int Stop                    = Stationery + 1;
      public const int Stream                  = Stop + 1;
      public const int Stretcher               = Stream + 1;
      public const int Strikeout               = Stretcher + 1;
      public const int Stroke                  = Strikeout + 1;
      /// <summary>
      /// Style is Stroke + 1, which is 285, and Styles is 286.
      /// </summary>
      public const int Style                   = Stroke + 1;
      public const int Styles                  = Style + 1;
      public const int Subject                 = Styles + 1;
      public const int SubsetFonts             = Subject + 1;
      public const int Subscript               = SubsetFonts + 1;
      public const int Superscript             = Subscript + 1;
      /// <summary>
      /// At 291, this constant hides the System namespace for code in this class, so framework
      /// types are reached through global::System.
      /// </summary>
      public const int System                  = Superscript + 1;
      public const int Tab                     = System + 1;
      /// <summary>
      /// Table is Tab + 1, which is 293.
      /// </summary>
      public const int Table                   = Tab + 1;
      public const int Tabloid                 = Table + 1;
      public const int Target                  = Tabloid + 1;
      public const int Template                = Target + 1;
      public const int Text                    = Template + 1;
      public const int Tight                   = Text + 1;
      public const int Title                   = Tight + 1;
      public const int TOC                     = Title + 1;
      public const int Top                     = TOC + 1;
      public const int TransparentColor        = Top + 1;
      public const int Tree                    = TransparentColor + 1;
      /// <summary>
      /// At 304, this constant likewise hides System.Type inside this class.
      /// </summary>
      public const int Type                    = Tree + 1;
      public const int Underline               = Type + 1;
      public const int User                    = Underline + 1;
      public const int VAlign                  = User + 1;
      public const int Value                   = VAlign + 1;
      public const int Vertical                = Value + 1;
      public const int Viewer                  = Vertical + 1;
      public const int Visible                 = Viewer + 1;
      public const int WhiteCircle             = Visible + 1;
      public const int WhiteSquare             = WhiteCircle + 1;
      /// <summary>
      /// Width is WhiteSquare + 1, which is 314.
      /// </summary>
      public const int Width                   = WhiteSquare + 1;
      public const int WMF                     = Width + 1;
      public const int Word                    = WMF + 1;
      /// <summary>
      /// X is 317 and X1 to X3 are 318 to 320; Y is 321 and Y1 to Y3 are 322 to 324.
      /// </summary>
      public const int X                       = Word + 1;
      public const int X1                      = X + 1;
      public const int X2                      = X1 + 1;
      public const int X3                      = X2 + 1;
      public const int Y                       = X3 + 1;
      public const int Y1                      = Y + 1;
      public const int Y2                      = Y1 + 1;
      /// <summary>
      /// At 324, Y3 ends the chain, so a member added after it as Y3 + 1 would get 325.
      /// </summary>
      public const int Y3                      = Y2 + 1;
    }
  }
}
