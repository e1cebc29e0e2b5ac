using System.Collections;
using Obmevel.Utils;
using Obmevel.Report.Measuring;
using Obmevel.Report.Projection;
using Obmevel.Report.Text;
using Obmevel.Drawing;
using Obmevel.PDF;

namespace Obmevel.Report.Section
{
#region PageContainer

/// <summary>
/// Представляет контейнер источника страницы.
/// Represents container of page source.
/// </summary>
public class PageContainer : Block, IPageContainer
{
				/// <summary>
				/// Must be set before Measure, DropLayout or ScanStyles, which all call it without
				/// a null check.
				/// </summary>
				private IPage _page;


#region Constructor

				/// <summary>
				/// Конструктор по умолчанию.
				/// Default constructor.
				/// </summary>
				public PageContainer()
				{
								_type = ElementType.Page;
					_page = null;
				}
#endregion


#region Public properties

				/// <summary>
				/// Источник страницы.
				/// Connection to page source.
				/// </summary>
				public IPage Page
				{
								get {
												return _page;
								}
								set {
												_page = value;
								}
				}
#endregion


#region Public methods

				/// <summary>
				/// Возвращает результат работы процедуры измерения.
				/// Returns measure process result.
				/// </summary>
				/// <param name="composition">Экземпляр представления для операции измерения.Instance of composition for measure process.</param>
				/// <param name="graphics">Графическое устройства. Graphics device.</param>
				/// <param name="flush">Признак необходимости размещения элемента вне зависимости от его размеров. Flag for instantly flush independently from element size.</param>
				/// <param name="flushing">Признак возникновение выброса. Flag of flush.</param>
				/// <returns>Результат работы процедуры измерения. Measure process result.</returns>
				public override Status Measure(Projection.IComposition composition, IGraphics graphics, bool flush, bool flushing)
    {
        // Marked as measured before delegating; the page's status is returned unchanged.
        _measured = true;
        return _page.Measure(composition, graphics, flush, flushing);
    }

				/// <summary>
				/// Удаляет информацию об измерении компоновки.
				/// Deletes compostion's measure information.
				/// </summary>
				public override void DropLayout()
    {
        // The page's layout is dropped first, then this block's own state.
        _page.DropLayout();
        base.DropLayout();
    }

				/// <summary>
				/// Сканирует свойства изменения общих стилей.
				/// Scans for common style modifications.
				/// </summary>
				/// <param name="hash">Хэшированная таблица стилей по глобальным идентификаторам. Hashkeyed styles by global identificators.</param>
				public override void ScanStyles(Hashtable hash)
    {
        // The page is scanned before the block's own styles.
        _page.ScanStyles(hash);
        base.ScanStyles(hash);
    }
#endregion
}
#endregion
}
