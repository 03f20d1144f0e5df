/*
 * Turns a file's shell icons into managed Icon objects by rebuilding an .ico file image in memory.
 * The constructor gets a large and a small icon handle from SHGetFileInfo, converts each with
 * GetIcon, loads the bytes into an Icon and destroys the handle. GetIcon draws the icon's colors
 * and then its mask into DIB sections through one memory DC. It then writes the directory, header,
 * stock palette and both pixel blocks to a stream.
 */
using System;
using System.Runtime.InteropServices;
using System.Drawing;
using System.IO;

namespace HIconToIcon
{
	public class NativeIcontoIcon
	{
		private class BITMAP{
			public int bmType;
			public int bmWidth;
			public int bmHeight;
			public int bmWidthBytes;
			public Int16 bmPlanes;
			public Int16 bmBitsPixel;
			private IntPtr bmBits;
		}
		/// <summary>
		/// Sequential layout gives the 40-byte Win32 header; planes occupy the low 16 bits of
		/// biPlanesAndBitcount and bit count the high 16.
		/// </summary>
		[StructLayout(LayoutKind.Sequential)] private class BITMAPINFOHEADER{
			public uint biSize;
			public Int32 biWidth;
			public Int32 biHeight ;
			public uint biPlanesAndBitcount;
			public uint biCompression;
			public uint biSizeImage;
			public Int32 biXPelsPerMeter;
			public Int32 biYPelsPerMeter;
			public uint biClrUsed;
			public uint biClrImportant;
		}
		private class ICONDIR1
		{
			private short idReserved;
			private short idType;
			private short idCount;
			private byte bWidth;
			private byte bHeight ;
			private byte bColorCount;
			private byte bReserved;
			private short wPlanes;
			private short wBitCount;
			private UInt32 dwBytesInRes;
			private UInt32 dwImageOffset;
		}
		private struct ICONINFO
		{
			public uint fIcon;
			public uint xHotspot;
			public uint yHotspot;
			public IntPtr hbmMask;
			public IntPtr hbmColor;
		}

		public enum DI_Flags : int
		{
			DI_MASK = 1,
			DI_IMAGE = 2,
			DI_NORMAL = 3
		}
		private const int DEFAULT_PALETTE = 15;
		private const UInt32 SHGFI_ICON = 0x000000100;     // get icon

		private const UInt32 SHGFI_ICON_SM = 0x000000101;     // get icon	
		[DllImport("coredll", EntryPoint = "ExtractIconEx")]
		private static extern IntPtr ExtractIconEx(
			string lpszFile,
			int nIconIndex,
			out IntPtr phiconLarge,
			out IntPtr phiconSmall,
			uint nIcons);
		
		[DllImport("coredll", EntryPoint = "DestroyIcon")]
		private static extern bool DestroyIcon(IntPtr hIcon);
		
		[DllImport("coredll", EntryPoint = "DeleteObject")]
		private static extern bool DeleteObject(IntPtr hGdiObj);
		
		[DllImport("coredll", EntryPoint = "DeleteDC")]
		private static extern bool DeleteDC(IntPtr hDC);
		
		[DllImport("coredll", EntryPoint = "ReleaseDC")]
		private static extern bool ReleaseDC(IntPtr hWnd, IntPtr hDC);
		
		[DllImport("coredll", EntryPoint = "GetObject")]
		private static extern int GetObject(IntPtr hObj, int cb, BITMAP bi);
		
		[DllImport("coredll", EntryPoint = "DrawIconEx")]
		private static extern bool DrawIconEx(
			IntPtr hdc,
			int xLeft,
			int yTop,
			IntPtr hIcon,
			int cxWidth,
			int cyWidth,
			uint istepIfAniCur,
			Int32 hbrFlickerFreeDraw,
			DI_Flags diFlags);
		
		[DllImport("coredll", EntryPoint = "CreateDIBSection")]
		private static extern IntPtr CreateDIBSection(
			IntPtr hdc,
			BITMAPINFOHEADER pbmi,
			uint iUsage,
			out IntPtr ppvBits,
			IntPtr hSection,
			uint dwOffset);
		
		[DllImport("coredll", EntryPoint = "GetStockObject")]
		private static extern IntPtr GetStockObject(Int32 fnObject);
		
		[DllImport("coredll", EntryPoint = "CreateCompatibleBitmap")]
		private static extern IntPtr CreateCompatibleBitmap(
			IntPtr hdc,
			int nWidth,
			int nHeight);
		
		[DllImport("coredll", EntryPoint = "CreateCompatibleDC")]
		private static extern IntPtr CreateCompatibleDC(
			IntPtr hdc);
		
		[DllImport("coredll", EntryPoint = "GetPaletteEntries")]
		private static extern uint GetPaletteEntries(
			IntPtr hpal,
			uint iStartIndex,
			uint nEntries,
			Int32[] lppe);
		
		[DllImport("coredll", EntryPoint = "GetSystemPaletteEntries")]
		private static extern uint GetSystemPaletteEntries(
			IntPtr hdc,
			uint iStartIndex,
			uint nEntries,
			Int32[] lppe);
		
		[DllImport("coredll", EntryPoint = "SHGetFileInfo")]
		private static extern uint SHGetFileInfo(
			string pszPath,
			uint dwFileAttributes,
			byte[] psfi,
			uint cbFileInfo,
			uint uFlags);



		private Icon wNetIcon;
		private Icon wNetIconSmall;
		
		public NativeIcontoIcon(string FileName)
		{
			byte[] aByte = new byte[692];
			byte[] aByteSmall = new byte[692];

			SHGetFileInfo(FileName, 0, aByte, (uint)aByte.Length, SHGFI_ICON);
			SHGetFileInfo(FileName, 0, aByteSmall, (uint)aByteSmall.Length, SHGFI_ICON_SM);

			// SHGetFileInfo's record starts with the icon handle, read here from the first four
			// bytes.
			IntPtr hIconLarge = new IntPtr(BitConverter.ToInt32(aByte, 0));
			IntPtr hIconSmall = new IntPtr(BitConverter.ToInt32(aByteSmall, 0));

			// The .ico bytes stand alone, so the native handle can be destroyed once the Icon is
			// built.
			Icon iconLarge = new Icon(new MemoryStream(GetIcon(hIconLarge, true)));    //Large Icons
			Icon iconSmall = new Icon(new MemoryStream(GetIcon(hIconSmall, false))); //Small Icons
			DestroyIcon(hIconLarge);
			DestroyIcon(hIconSmall);
			this.NetIcon = iconLarge;
			this.NetIconSmall = iconSmall;
		}

		public Icon NetIcon
		{
			get
			{
				return wNetIcon;
			}
			set
			{
				wNetIcon = value;
			}
		}

		public Icon NetIconSmall
		{
			get
			{
				return wNetIconSmall;
			}
			set
			{
				wNetIconSmall = value;
			}
		}
		/// <summary>
		/// Builds a one-image .ico at a fixed 32x32 or 16x16 size, with 8-bit palette colors plus a
		/// 1-bit mask. The caller keeps ownership of hIcon, and the GDI objects made here are
		/// released.
		/// </summary>
		public byte[] GetIcon(IntPtr hIcon, bool bLarge)
		{
			MemoryStream Stream = new MemoryStream();
			BinaryWriter Writer = new BinaryWriter(Stream);

			IntPtr hDC = OpenNETCF.Win32.Core.GetDC(IntPtr.Zero);
			int iWidth = bLarge ? 32 : 16;
			int iHeight = bLarge ? 32 : 16;
			BITMAPINFOHEADER pBitmapInfoHeader = new BITMAPINFOHEADER();
			pBitmapInfoHeader.biCompression = 0;
			pBitmapInfoHeader.biHeight = iHeight;
			pBitmapInfoHeader.biWidth = iWidth;
			pBitmapInfoHeader.biSize = (uint)System.Runtime.InteropServices.Marshal.SizeOf(typeof(BITMAPINFOHEADER));
			// Planes 1 and bit count 8: 524289 is 8 * 65536 + 1.
			pBitmapInfoHeader.biPlanesAndBitcount = 524289;
			// Rows are padded to 4 bytes: 32 wide gives (256 + 31) & ~31 = 256 bits = 32 bytes,
			// times 32 rows = 1024; 16 wide gives 256.
			pBitmapInfoHeader.biSizeImage = (uint)(((iWidth * 8 + 31) & ~31) >> 3) * (uint)iHeight;
			pBitmapInfoHeader.biXPelsPerMeter = 2834;
			pBitmapInfoHeader.biYPelsPerMeter = 2834;
			IntPtr ppvBits;
			IntPtr hBitmap = CreateDIBSection(hDC, pBitmapInfoHeader, 1, out ppvBits, IntPtr.Zero, 0);
			IntPtr hCompatibleDC = CreateCompatibleDC(hDC);
			IntPtr hOldBitmap = OpenNETCF.Win32.Core.SelectObject(hCompatibleDC, hBitmap);
			DrawIconEx(hCompatibleDC, 0, 0, hIcon, 0, 0, 0, 0, DI_Flags.DI_IMAGE);
			// The bitmap is deselected so it can be deleted later; a bitmap still selected into a
			// DC cannot be.
			OpenNETCF.Win32.Core.SelectObject(hCompatibleDC, hOldBitmap);
			// Directory: reserved 0, type 1, one image; then the entry with size, color count 0,
			// reserved 0, one plane and 8 bits.
			Writer.Write((Int16)0);
			Writer.Write((Int16)1);
			Writer.Write((Int16)1);
			Writer.Write((byte)iWidth);
			Writer.Write((byte)iHeight);
			Writer.Write((byte)0);
			Writer.Write((byte)0);
			Writer.Write((UInt16)1);
			Writer.Write((UInt16)8);
			// Position 14 holds the entry's byte count, written as 0 now and patched at the end.
			int sizePosition = (int)Stream.Position;
			int iImageSize = System.Runtime.InteropServices.Marshal.SizeOf(typeof(BITMAPINFOHEADER));
			Writer.Write(0);
			// Offset 22 is the 6-byte directory plus the 16-byte entry, where the header begins.
			Writer.Write(sizePosition + 8);
			Int32[] palette = new Int32[256];
			IntPtr hPalette = GetStockObject(DEFAULT_PALETTE);
			// Only the number of entries actually copied is written and counted, at 4 bytes each.
			uint iPaletteSize = GetPaletteEntries(hPalette, 0, 256, palette);
			iImageSize += (int)iPaletteSize * 4;
			Writer.Write(pBitmapInfoHeader.biSize);
			Writer.Write(pBitmapInfoHeader.biWidth);
			// Icon images store double height to cover the color rows and the mask rows after
			// them.
			Writer.Write(pBitmapInfoHeader.biHeight * 2);
			Writer.Write(pBitmapInfoHeader.biPlanesAndBitcount);
			Writer.Write(pBitmapInfoHeader.biCompression);
			Writer.Write(pBitmapInfoHeader.biSizeImage);
			Writer.Write(pBitmapInfoHeader.biXPelsPerMeter);
			Writer.Write(pBitmapInfoHeader.biYPelsPerMeter);
			Writer.Write(iPaletteSize);
			Writer.Write(0);
			for (int iCount = 0; iCount < iPaletteSize; iCount++)
			{
				// With red in the low byte of each PALETTEENTRY, this emits blue, green, red and a
				// zero, which is the color table order.
				Writer.Write((byte)((palette[iCount] >> 16) & 0xFF));
				Writer.Write((byte)((palette[iCount] >> 8) & 0xFF));
				Writer.Write((byte)(palette[iCount] & 0xFF));
				Writer.Write((byte)0);
			}
			// The color bits are copied before the mask section is created, since that call
			// overwrites ppvBits.
			byte[] buffer = new byte[pBitmapInfoHeader.biSizeImage];
			System.Runtime.InteropServices.Marshal.Copy(ppvBits, buffer, 0, (int)pBitmapInfoHeader.biSizeImage);
			Writer.Write(buffer, 0, (int)pBitmapInfoHeader.biSizeImage);
			iImageSize += (int)pBitmapInfoHeader.biSizeImage;
			// 65537 packs one plane and 1 bit per pixel for the mask.
			pBitmapInfoHeader.biPlanesAndBitcount = 65537;
			// For 32 wide, (32 + 31) & ~31 = 32 bits = 4 bytes, times 32 rows = 128; 16 wide gives
			// 64.
			pBitmapInfoHeader.biSizeImage = (uint)(((iWidth + 31) & ~31) >> 3) * (uint)iHeight;
			IntPtr hMask = CreateDIBSection(hDC, pBitmapInfoHeader, 0, out ppvBits, IntPtr.Zero, 0);
			hOldBitmap = OpenNETCF.Win32.Core.SelectObject(hCompatibleDC, hMask);
			DrawIconEx(hCompatibleDC, 0, 0, hIcon, 0, 0, 0, 0, DI_Flags.DI_MASK);
			OpenNETCF.Win32.Core.SelectObject(hCompatibleDC, hOldBitmap);
			buffer = new byte[pBitmapInfoHeader.biSizeImage];
			System.Runtime.InteropServices.Marshal.Copy(ppvBits, buffer, 0, (int)pBitmapInfoHeader.biSizeImage);
			Writer.Write(buffer, 0, (int)pBitmapInfoHeader.biSizeImage);
			iImageSize += (int)pBitmapInfoHeader.biSizeImage;
			// The byte count is 40 + palette bytes + color bits + mask bits, for example 40 + 1024
			// + 1024 + 128 = 2216 for 32x32 with 256 entries.
			Writer.BaseStream.Position = sizePosition;
			Writer.Write(iImageSize);
			DeleteObject(hBitmap);
			DeleteObject(hMask);
			DeleteDC(hCompatibleDC);
			ReleaseDC(IntPtr.Zero, hDC);
			return Stream.ToArray();
		}
		/// <summary>
		/// Wraps a FileInfo so ToString yields just the file name, while FullName keeps the full
		/// path.
		/// </summary>
		public class MyFileInfo
		{
			private System.IO.FileInfo m_fi;

			public string FullName
			{
				get
				{
					return m_fi.FullName;
				}
			}
			public string Name
			{
				get
				{
					return m_fi.Name;
				}
			}

			public MyFileInfo(string sFile)
			{
				m_fi = new System.IO.FileInfo(sFile);
			}

			public override string ToString()
			{
				return m_fi.Name;

			}

		}
	} // End of class
} // End of namespace
