/*
 * Groups gadget value entities with no data of its own: AddGadgetValueEntity stores each one under
 * its ProtocolID, Initialize empties them, and Clone gives a new container that shares only the
 * parent frame.
 */
namespace TalbeNia.Shared.Gadget
{
    /// <summary>
    /// データを持たずコンテナの役割を果たすガジェットです。
    /// </summary>
    public class ContainerGadget : GadgetBase
    {
        #region コンストラクタ

        /// <summary>
        /// コンストラクタです。
        /// </summary>
        public ContainerGadget()
        {
        }

        #endregion

        #region 操作メソッド：受信操作系

        /// <summary>
        /// 受信値を初期化します。
        /// </summary>
        public void  Initialize()
        {
            // Removes every entry added through AddGadgetValueEntity so the container can be
            // filled again.
            _valueDictionary.Clear();
        }

        #endregion

        #region 操作メソッド：ユーティリティ系

        /// <summary>
        /// このガジェットの値クラスのインスタンスを追加する。
        /// </summary>
        /// <param name="gadgetValueEntity">追加する値クラスのインスタンス</param>
        public void AddGadgetValueEntity(GadgetEntity gadgetValueEntity)
        {
            // An existing ProtocolID is skipped, so the first entity added for an ID is kept and
            // later ones are ignored.
            if (!_valueDictionary.ContainsKey(gadgetValueEntity.ProtocolID))
            {
                _valueDictionary.Add(gadgetValueEntity.ProtocolID, gadgetValueEntity);
            }
        }

        #endregion

        public override GadgetBase Clone()
        {
            ContainerGadget temp = new ContainerGadget();
            // Only the parent frame reference is carried over, and this container's entries are
            // not copied.
            temp.ParentFrame = this.ParentFrame;

            return temp;
        }
    }
}
