/*
 * Provides a string queue shared between the C_COMW worker thread and the main report thread. Each
 * operation takes the Monitor lock on the inner Queue for its whole body and releases it in a
 * finally block. Each call is therefore atomic on its own, though a sequence of calls is not.
 * Dequeue and Peek return null on an empty queue, which callers treat as "nothing yet".
 */
using System;
using System.Collections;

namespace TALSALIN.Sale.CreateReport
{
    /// <summary>
    /// スレッド間のデータ交換用キュー
    /// </summary>
    public class QueueClass
    {
        /// <summary>
        /// キュー名
        /// </summary>
        public string QueueName;

        /// <summary>
        /// 格納キュー
        /// </summary>
        private Queue StoreCommandQueue;



        /// <summary>
        /// スレッド間のデータ交換用キュー
        /// </summary>
        public QueueClass()
        {
            // The inner non-generic Queue is also the lock object for every method.
            StoreCommandQueue = new Queue();
        }

        /// <summary>
        /// キューエンキュー
        /// </summary>
        /// <param name="argStrCmd">エンキューデータ</param>
        public bool Enqueue(string argStrCmd)
        {
            bool wRet = false;

            // スレッドの排他制御
            System.Threading.Monitor.Enter(this.StoreCommandQueue);
            // Enter comes before the try so that Exit in finally only runs once the lock is
            // actually held.
            try
            {
                this.StoreCommandQueue.Enqueue(argStrCmd);
                wRet = true;
            }
            finally
            {
                System.Threading.Monitor.Exit(this.StoreCommandQueue);
            }
            return (wRet);
        }

        /// <summary>
        /// キューデキュー
        /// </summary>
        /// <returns>デキューしたデータ</returns>
        public string Dequeue()
        {
            string wRet = null;

            // スレッドの排他制御
            System.Threading.Monitor.Enter(this.StoreCommandQueue);
            try
            {
                // キューにデータが存在する場合
                if (this.StoreCommandQueue.Count > 0)
                {
                    // Items are stored as object and turned back into strings. On an empty queue
                    // the method returns null rather than throwing.
                    wRet = Convert.ToString(this.StoreCommandQueue.Dequeue());
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this.StoreCommandQueue);
            }
            return (wRet);
        }

        /// <summary>
        /// キューピーク
        /// </summary>
        /// <returns>ピークしたデータ</returns>
        public string Peek()
        {
            string wRet = null;

            // スレッドの排他制御
            System.Threading.Monitor.Enter(this.StoreCommandQueue);
            try
            {
                // キューにデータが存在する場合
                if (this.StoreCommandQueue.Count > 0)
                {
                    // This works like Dequeue but leaves the item in place.
                    wRet = Convert.ToString(this.StoreCommandQueue.Peek());
                }
            }
            finally
            {
                System.Threading.Monitor.Exit(this.StoreCommandQueue);
            }
            return (wRet);
        }

        /// <summary>
        /// キュークリア
        /// </summary>
        public void QueueClear()
        {
            // スレッドの排他制御
            System.Threading.Monitor.Enter(this.StoreCommandQueue);
            try
            {
                this.StoreCommandQueue.Clear();
            }
            finally
            {
                System.Threading.Monitor.Exit(this.StoreCommandQueue);
            }
        }

        /// <summary>
        /// キュー数取得
        /// </summary>
        /// <returns>キュー数</returns>
        public int QueueCount()
        {
            int wRet = 0;

            // スレッドの排他制御
            System.Threading.Monitor.Enter(this.StoreCommandQueue);
            try
            {
                // The count is only a snapshot. With a single consumer, as in CreateReportClass, a
                // nonzero count means the next Dequeue returns an item.
                wRet = this.StoreCommandQueue.Count;
            }
            finally
            {
                System.Threading.Monitor.Exit(this.StoreCommandQueue);
            }
            return (wRet);
        }
    }
}
