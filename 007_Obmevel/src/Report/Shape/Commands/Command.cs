using System;
using Obmevel.Utils;

namespace Obmevel.Report.Shape.Commands
{
#region Command

/// <summary>
/// Представляет команду набора.
/// Represents instruction of composition.
/// </summary>
public class Command : ICommand
{
				/// <summary>
				/// Subclasses set this in their constructors; the base constructor leaves it at
				/// CommandType.Default.
				/// </summary>
				protected CommandType _type;

    /// <summary>
				/// Конструктор по умолчанию.
				/// Default constructor.
				/// </summary>
				public Command()
				{
								_type = CommandType.Default;
				}

    /// <summary>
				/// Возвращает тип команды.
				/// Returns type of command.
				/// </summary>
				public CommandType Type
				{
								get {
												return _type;
								}
				}
}
#endregion
}
