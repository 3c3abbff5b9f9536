/*
 * Stores data for a list of fibers. DataForMassSplicer holds four info strings and one FiberData
 * per fiber, and each FiberData holds seven data strings and an error list that grows one slot at
 * a time. Call SetNo before AddError, because the fiber list starts empty and AddError ignores any
 * index at or above Count.
 */
using System;
using System.Windows.Forms;
using C1.Win.C1FlexGrid;

namespace DATACONNECTION
{
	/// <summary>
	/// 1光ファイル分のデータを取得する
	/// </summary>
	public class FiberData
	{
		private int errcount_;
		private string[] err_;
		public int ErrCount {
			get {return errcount_;}
		}
		
		private string[] data;
		public string[] Data
		{
			get { return this.data; }
			set { this.data = value; }
		}
		public string[] Err{
			get { return this.err_; }
			set { this.err_ = value; }
		}
		
		public FiberData(int count) {
			this.Data = new string[count];
			this.Err = new string[0];
			errcount_ = 0;
		}
		public void AddErr() {
			// The count is incremented before the resize, so after two calls Err has length 2. New
			// slots stay null until a caller fills them.
			Array.Resize(ref err_,++errcount_);
		}
	}
	
	/// <summary>
	/// 1回の通信分のデータを配列で保持する
	/// </summary>
	public class DataForMassSplicer
	{
		public const int INFO_DATA_COUNT = 4;
		public const int FIBER_DATA_COUNT = 7;
		
		private string[] info;
		private FiberData[] no_;
		public string[] Info
		{
			get { return this.info; }
			set { this.info = value; }
		}
		public FiberData[] No
		{
			get { return this.no_; }
			set { this.no_ = value; }
		}
		
		private int count_;
		public int Count {
			get { return count_; }
		}
		
		public DataForMassSplicer()
		{
			Info = new string[INFO_DATA_COUNT];
			no_ = new FiberData[0];
			count_ = 0;
		}
		
		public void AddError(int fiberIndex) {
			if (fiberIndex >= count_) {
				return;
			}
			no_[fiberIndex].AddErr();
		}
		
		public void SetNo(int count) {
			count_ = count;
			// Every slot gets a fresh FiberData, so calling SetNo again drops all earlier data and
			// errors, even at indexes that survive the resize.
			Array.Resize(ref no_, count);
			for (int i = 0; i < count; i++) {
				no_[i] = new FiberData(FIBER_DATA_COUNT);
			}
		}
	}
}
