namespace MyWebLibs.Daltavan
{
	/// <summary>이 클래스는 이미지 처리에 필요한 인자들을 담는 객체이다.</summary>
	public class GenerateParams
	{
		public GenerateParams()
		{
		}

		//적용되는 이미지의 사이즈를 지정하여 각 비트를 On/Off한다
		//ex) uint imgSize =	ImageSize.Large |
		//									ImageSize.Middle;
		public uint AppliedImagePerSize = 0;
		//스트링의 적용방식 
		//base81 -	0x80(DOI: 타원에 맞추어 출력 true/ false-글자단위로 칼럼별로 출력)
		//base =	0x38(세로정렬: 중앙-왼쪽-오른쪽, 왼쪽정렬: true/false 
		//0111-1000; 0xff:상위비트중 0x80우(0: 좌측상단 정렬, 1: 중앙정렬)
		//bottom(0x7): 세로: 0-상단, 1-중앙, 2-하단, 
		//				가로: 1-중앙, 2-좌측, 4-우측, Appended(0x4), Assign(0x8) by 000x_1xxx
		public byte StringUsingMethod = 0;


		///base Image와 overImage 인수들
		public string OverImageName;	//overImage는 기본이미지가 위치한 폴더 보다 한단계 하위의 폴더에 잇다
		///overString인수들 
		public string AppendString;	//2byte string 	
		/// <summary>
		/// True draws the caption in the overlay's space, false positions it on the base image.
		/// </summary>
		public bool StringDependentOnImage;			//stirg's base who? true - image, false - setting position -> X
		///overString 인수들
		public int StringRotate;		//회전
		//알파(불투명도,불투명도) : 0 - 보이지 않음, 100-원본 그대로
		public int StringAlpha;	
		public string StringColor;
		public string StringFont;		//폰트(폰트의 종류)
		public int StringSize;			//크기(픽셀단위의 X.Y의 폰트크기 지정)
		///overPosition 인수들
		public int[] OverXY;			//2byte int -> base image's Position 
		//0보다 크면 clockwise rotate, 음수는 counter-clockwise rotate(시계/반시계방향 회전) 
		public int OverRotate = 0;
		public int OverAlpha;		//0 - 보이지 않음, 100-원본 그대로
		/// <summary>
		/// An entry of -1 means automatic: centred in overlay mode, zero in base-image mode.
		/// </summary>
		public int[] OverStringPosXY;	//설정치 정보가 없거나 적합하지 않을 경우 적합한 기본값을 적용함
		/// <summary>
		/// Percent of the overlay's own size, e.g. 50 draws it at half size before placement.
		/// </summary>
		public int OverPercent;	//비율(베이스에 대한 오버의 비율을 전체퍼센트로 표현하여 지정) 
		//내부 계산용
		public bool OverStringHAuto;	//component internal use field
		public bool OverStringVAuto;	//component internal use field
		/// <summary>
		/// These fields are copied into no image call here.
		/// </summary>
		public int OriginalSize;		//component internal use field
	}
}
