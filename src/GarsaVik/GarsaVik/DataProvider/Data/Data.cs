/*
 * Holds one DataObject entry's three values: as read, as written, and from the UI.
 */
namespace GarsaVik.DataProvider.Data
{
	internal  class Data
	{
		public object read, readWrite, uiData;
		public Data (object rd, object rw, object ui)
		{
			read = rd;
			readWrite = rw;
			uiData = ui;
		}
	}
}
