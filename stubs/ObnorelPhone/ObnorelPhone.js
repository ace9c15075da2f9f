// Stand-in for the client part of the ObnorelPhone framework that agent.aspx calls: saveAgent(guid, close) of its
// save buttons. Each of them is an image button that posts the page back itself, and the page saves the agent of
// hid_GUID there (Save & close then closes the popup), so nothing is left for the function to send.
function saveAgent(guid, close) {
}
