<%@ Page Language="C#" AutoEventWireup="false" Inherits="DalveTo.MiveVio.MediaFileDownloaderPage" %>
<!DOCTYPE html>
<html><head><title></title></head><body></body></html>
