using Obmevel.Utils;

namespace Obmevel.Report.Shape.Commands
{
				/// <summary>
				/// Команда, завершающая замкнутый набор.
				/// Finilizing instruction for closed composition.
				/// </summary>
				public class ClosePath : Command, IClosePath
				{

				/// <summary>
				/// Конструктор по умолчанию.
				/// Default constructor.
				/// </summary>
				public ClosePath()
				{
								// Carries no coordinates; only the type tells consumers to close
								// the current figure.
								_type = CommandType.ClosePath;
				}
}
}
