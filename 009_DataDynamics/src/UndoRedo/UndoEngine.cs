/*
 * Undo history for commands. A caller pushes a command with the data it needs, and Pop later
 * removes the newest entry and calls the command's Undo with that same data. Push does not execute
 * the command. A command whose CanUndo is false clears all stored history instead of being
 * recorded, which the base UndoableCommand always does.
 */
using System.Collections;
using DataDynamics.Shared;

namespace UndoRedo
{
	internal class UndoableCommand : DisposableObject
	{
		private int _cmdId;
		private object _undoData;

		public UndoableCommand(int id)
		{
			_cmdId = id;
		}

		public int Id
		{
			get { return _cmdId; }
		}

		public object Tag
		{
			get { return _undoData; }
			set { _undoData = value; }
		}

		public virtual string Title
		{
			get 
			{
				return _cmdId.ToString(); 
			}
		}

		public virtual string Description
		{
			get 
			{
				return string.Empty;
			}
		}

		public virtual string Label
		{
			get 
			{
				return _cmdId.ToString();
			}
		}

		public virtual string Tooltip
		{
			get 
			{
				return string.Empty;
			}
		}

		/// <summary>
		/// Returns false in the base class, so a subclass must override this for its entries to be
		/// kept.
		/// </summary>
		public virtual bool CanUndo()
		{
			return false;
		}

		public virtual void Execute(object data)
		{
		}

		public virtual void Undo(object data)
		{
		}
	}

	internal class UndoEntry 
	{
		private UndoableCommand _command;
		private object _data;

		public UndoEntry(UndoableCommand cmd, object data)
		{
			_command = cmd;
			_data = data;
		}

		public UndoableCommand Command
		{
			get { return _command; }
		}

		public object Data
		{
			get { return _data; }
		}

		public void Apply()
		{
			if (_command != null)
				_command.Execute(_data);
		}


		public void Revert()
		{
			if (_command != null)
				_command.Undo(_data);
		}

	}
    

	internal class UndoStack
	{
		private Stack _items;

		public UndoStack()
		{
			_items = new Stack();
		}

		#region Count

		public int Count
		{
			get { return _items.Count; }
		}

		#endregion
		
		#region Top

		public UndoEntry Top
		{
			get { return _items.Peek() as UndoEntry; }
		}

		#endregion

		#region Push
		
		public void Push(UndoableCommand cmd, object data)
		{
			if (cmd != null)
			{
				if (cmd.CanUndo())
				{
					_items.Push(new UndoEntry(cmd, data));
				}
				else 
				{
					// Entries cleared here are not disposed, unlike those removed by DisposeAll.
					_items.Clear();
				}
			}
		}
		#endregion

		#region Pop
		public void Pop()
		{
			// Stack.Pop throws InvalidOperationException when the stack is empty, and Peek in Top
			// does the same.
			UndoEntry item = _items.Pop() as UndoEntry;
			if (item != null)
			{
				item.Command.Undo(item.Data);
			}
		}
 
		#endregion

		#region DisposeAll
		public void DisposeAll()
		{
			// Disposes every stored command before emptying the stack.
			foreach(UndoEntry ri in _items)
			{
				ri.Command.Dispose();
			}
			_items.Clear();
		}
		#endregion

	}

}
