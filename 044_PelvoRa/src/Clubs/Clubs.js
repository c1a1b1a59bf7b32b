// Client functions the club modules' links call (ClubsMain, ClubClassList, ClubSubMain, SubClubMenu, ClubMangement, MemberList).
function NotYetLogined() { alert('로그인 후 이용할 수 있습니다.'); }
function DoNotAccess() { alert('클럽 회원만 들어갈 수 있습니다. 먼저 가입하세요.'); }
function NotYetAgreement(clubId, classId, page) { alert('아직 시삽의 승인이 나지 않았습니다.'); }
function OpenWin(clubId) { window.open('/Clubs/UserJoin.aspx?clubId=' + clubId, 'UserJoin', 'width=460,height=420'); }
function OpenJoinInfoModifyWin(clubId, openerUri) {
	window.open('/Clubs/UserJoinInfoModify.aspx?clubId=' + clubId + '&openerUri=' + encodeURIComponent(openerUri), 'UserJoinInfoModify', 'width=460,height=420');
}
function WithdrawalFromClub(clubId, openerUri) {
	if (confirm('클럽에서 탈퇴하시겠습니까?'))
		location.href = '/Clubs/WithdrawFormClub.aspx?clubId=' + clubId + '&openerUri=' + encodeURIComponent(openerUri);
}
function OpenClubPage(page, clubId, userId) {
	window.open('/Clubs/' + page + '?clubId=' + clubId + (userId ? '&userId=' + encodeURIComponent(userId) : ''), page.replace('.', '_'), 'width=560,height=520,scrollbars=yes');
}
