/*
 * Checks that FindStart returns -1 on an empty stack and 2 after one entry from another game and
 * three from the current one, and that lowering MaxLength to 2 keeps the newest entry on top.
 */
using PocketSudoku;
using Xunit;

public class UndoTests
{
	[Fact]
	public void FindStartStopsAtTheGameOnTopAndMaxLengthDropsTheOldest()
	{
		UndoStack stack = new UndoStack();
		Assert.Equal(-1, stack.FindStart());
		Board other = new Board();
		other[0, 0].Number = 1;
		other.MakeStarting();
		stack.Push(new UndoStatus(other, 1));
		Board game = new Board();
		game.MakeStarting();
		for (byte i = 1; i <= 3; ++i)
		{
			Board b = game.Clone();
			b[1, 1].Number = i;
			stack.Push(new UndoStatus(b, i));
		}
		Assert.Equal(2, stack.FindStart());
		stack.MaxLength = 2;
		Assert.Equal(2, stack.Count);
		Assert.Equal(3, stack.Pop().CurrentNumber);
	}
}
