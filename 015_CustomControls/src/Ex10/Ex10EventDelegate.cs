using System;

namespace CustomControls.Ex10
{
	// 델리게이트
	// 형을 한정한 함수 포인터
	// 사용자 정의로 이벤트를 정의하기 위해 필요

	// 델리게이트를 형으로 해서 함수 포인터를 선언하는 형태
	// delegate void EventHandler(object source, EventArgs e);
	// 위와 같이 선언된 델리게이트는 사용은 아래와 같은 형으로 정적 함수를 가리킬 수 있다.
	// void OnClick(object source, EventArgs e) {}
	// 또한 델리게이트는 다중 캐스팅이 가능하다. 복수개의 함수를 가리킨다는 의미이다.
	public delegate void Ex10EventHandler(object source, Ex10EventArgs e);
}
