/*
 * Checks that each MessageIdEnum member, used as an id in message group 0, gives the expected
 * text, so the enum and the message table stay in step.
 */
using TALSALIN.Sale;
using Xunit;

namespace TALSALIN.Tests
{
    public class MessageClassTests
    {
        [Fact]
        public void MessageIdEnumGivesTheTextsThatC_ComwThreadClassMeans()
        {
            MessageClass msg = new MessageClass();
            // This text is a suffix, which RegisterRunTests shows appended to a tool path.
            Assert.Equal("の実行に失敗しました。", msg.GetMessage(0, (int)MessageClass.MessageIdEnum.NO_PROCESS));
            Assert.Equal("操作はユーザによりキャンセルされました。", msg.GetMessage(0, (int)MessageClass.MessageIdEnum.USER_CANCEL));
            Assert.Equal("通信が異常終了しました。\n再度操作を行って下さい。", msg.GetMessage(0, (int)MessageClass.MessageIdEnum.NO_READ_XDATA));
            Assert.Equal("通信が異常終了しました。\n帳票が作成されなかった種別は精算されていません。", msg.GetMessage(0, (int)MessageClass.MessageIdEnum.NO_READ_ZDATA));
        }
    }
}
